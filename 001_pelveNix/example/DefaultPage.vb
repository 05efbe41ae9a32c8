Namespace Example
    ''' <summary>
    ''' The example page: a slide menu whose links lead back here, with the item that a link's sm
    ''' value names selected.
    ''' </summary>
    Public Class DefaultPage
        Inherits System.Web.UI.Page

        Protected MenuLiteral As System.Web.UI.WebControls.Literal

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim m As New Menu()
            m.Width = 180
            m.AddParent("Products")
            m.AddChild("Slide menu", "Default.aspx?page=menu")
            m.AddChild("Panel bar", "Default.aspx?page=panelbar")
            m.AddChild("Coming soon", "")
            m.AddParent("Support", "", "60")
            m.AddChild("Documentation", "Default.aspx?page=docs")
            m.AddChild("Forums", "Default.aspx?page=forums")
            m.AddParent("Home", "Default.aspx")
            m.AddParent("Company")
            m.AddChild("About", "Default.aspx?page=about")
            m.AddChild("Contact", "Default.aspx?page=contact")
            If Request("sm") <> "" Then
                m.SelectedIndex = CInt(Request("sm"))
            End If
            MenuLiteral.Text = m.HTML()
        End Sub
    End Class
End Namespace
