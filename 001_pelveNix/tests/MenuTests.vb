''' <summary>
''' Checks the markup that Menu.HTML produces by building small menus, rendering them and searching
''' the returned string. Items are numbered from 1 in the order AddParent and AddChild are called,
''' with parents and children counted alike. That number is what SelectedIndex takes and what links
''' carry as sm. Every class, id and script name ends with a numeric suffix, so each test reads it
''' off the style sheet first. The shared helpers then cut the markup into parent boxes or single
''' item divs, so each assertion only sees the part it concerns.
''' </summary>
Public Class MenuTests
    ' Two parents without links, each with a linked child, the way a page builds its menu.
    Private Shared Function TwoParents() As Menu
        ' Numbered 1 Alpha, 2 Alpha One, 3 Beta, 4 Beta One; the tests pick SelectedIndex by these
        ' numbers.
        Dim m As New Menu()
        m.AddParent("Alpha")
        m.AddChild("Alpha One", "a1.aspx")
        m.AddParent("Beta")
        m.AddChild("Beta One", "b1.aspx")
        Return m
    End Function

    ' The number that ends every name of the menu, read off its style sheet.
    Private Shared Function Suffix(ByVal html As String) As String
        ' Takes the digits after .SM_p that are followed by a space and a brace, so a rule
        ' starting .SM_p7 { yields 7; with no match the group value is empty.
        Return Regex.Match(html, "\.SM_p(\d+) \{").Groups(1).Value
    End Function

    ' The markup of each parent, from its row up to the end of its box.
    Private Shared Function Boxes(ByVal html As String) As String()
        ' Splitting on each box's closing pair of divs gives one part per parent plus the trailing
        ' markup, so two parents yield three parts.
        Return Split(html, "<div class=""SMEmptyDiv" & Suffix(html) & """></div></div>")
    End Function

    ' The div of the item whose label is given, from its opening tag to the label.
    Private Shared Function ItemDiv(ByVal html As String, ByVal label As String) As String
        Dim labelAt As Integer = html.IndexOf(">" & label & "</div>")
        ' Searches backwards from the label for the nearest opening div with an id, which is the
        ' label's own item; the label must be present for these positions to hold.
        Dim divAt As Integer = html.LastIndexOf("<div id=", labelAt)
        ' The result stops before the label, so it holds the item's attributes and handlers but
        ' not its text.
        Return html.Substring(divAt, labelAt - divAt)
    End Function

    ' The box that the script takes as open at start.
    Private Shared Function OpenBox(ByVal html As String) As String
        ' The capture allows an empty value, which is how a menu with no open box shows up.
        Return Regex.Match(html, "var SMinitiallyOpenSub" & Suffix(html) & " = ""(\w*)"";").Groups(1).Value
    End Function

    <Fact>
    Public Sub EachChildRendersInsideItsParentsBox()
        Dim html As String = TwoParents().HTML()
        Dim parts() As String = Boxes(html)
        Assert.Equal(3, parts.Length)
        ' The parent's label is followed straight by its own box, whose id is SM, the suffix and
        ' 1Sub for the first parent.
        Assert.Contains(">Alpha</div><div id=""SM" & Suffix(html) & "1Sub""", parts(0))
        Assert.Contains("Alpha One</div>", parts(0))
        ' Alpha's part holds nothing of the second parent, so the boxes neither nest nor overlap.
        Assert.DoesNotContain("Beta", parts(0))
        Assert.Contains("Beta</div>", parts(1))
        Assert.Contains("Beta One</div>", parts(1))
    End Sub

    <Fact>
    Public Sub SelectedParentRendersSelectedWithItsBoxOpen()
        Dim m As Menu = TwoParents()
        ' Index 3 is the parent Beta.
        m.SelectedIndex = 3
        Dim html As String = m.HTML()
        Dim beta As String = ItemDiv(html, "Beta")
        Assert.Contains("class=""SM_ps" & Suffix(html) & """", beta)
        ' A selected parent carries no hover handler.
        Assert.DoesNotContain("onmouseover", beta)
        ' Beta's box is the one the script names as open, and it renders at full height and
        ' visible while Alpha's stays collapsed.
        Assert.Contains("<div id=""" & OpenBox(html) & """ style=""width:100; height:100; display:block;", Boxes(html)(1))
        Assert.Contains("height:0; display:none;", Boxes(html)(0))
    End Sub

    <Fact>
    Public Sub SelectedChildRendersSelectedAndOpensItsParent()
        Dim m As Menu = TwoParents()
        ' Index 4 is the child Beta One, so its parent Beta is expected to render selected as
        ' well.
        m.SelectedIndex = 4
        Dim html As String = m.HTML()
        Dim n As String = Suffix(html)
        Assert.Contains("class=""SM_cs" & n & """", ItemDiv(html, "Beta One"))
        Assert.Contains("smi/arrow_blue.gif", ItemDiv(html, "Beta One"))
        Assert.Contains("class=""SM_ps" & n & """", ItemDiv(html, "Beta"))
        Assert.Contains("<div id=""" & OpenBox(html) & """ style=""width:100; height:100; display:block;", Boxes(html)(1))
        Assert.Contains("class=""SM_c" & n & """", ItemDiv(html, "Alpha One"))
    End Sub

    <Fact>
    Public Sub SelectedItemUnderLinkedParentLeavesTheBoxClosed()
        ' Here the parent has a link of its own: Home is 1 and News is 2.
        Dim m As New Menu()
        m.AddParent("Home", "home.aspx")
        m.AddChild("News", "news.aspx")
        m.SelectedIndex = 2
        Dim html As String = m.HTML()
        ' Selecting a child under a linked parent opens no box and leaves the script's open box
        ' empty.
        Assert.DoesNotContain("display:block", html)
        Assert.Equal("", OpenBox(html))
        ' Selecting the linked parent itself marks it selected but still opens nothing.
        m.SelectedIndex = 1
        html = m.HTML()
        Assert.Contains("class=""SM_ps" & Suffix(html) & """", ItemDiv(html, "Home"))
        Assert.DoesNotContain("display:block", html)
    End Sub

    <Fact>
    Public Sub LinksCarryTheirPositionAndTarget()
        Dim m As New Menu()
        m.AddParent("Home", "home.aspx")
        m.AddChild("Search", "find.aspx?q=x")
        m.AddParent("Shop", "shop.aspx?a=1")
        m.URLTarget = "main"
        Dim html As String = m.HTML()
        ' The position is appended as sm after ? when the link has no query and after & when it
        ' has one: Home 1, Search 2, Shop 3.
        Assert.Contains("<a href=""home.aspx?sm=1"" target=""main"">", html)
        Assert.Contains("<a href=""find.aspx?q=x&sm=2"" target=""main"">", html)
        Assert.Contains("<a href=""shop.aspx?a=1&sm=3"" target=""main"">", html)
        ' With AutoIndex off, links keep their given form, and an empty URLTarget drops the target
        ' attribute.
        m.AutoIndex = False
        m.URLTarget = ""
        html = m.HTML()
        Assert.Contains("<a href=""home.aspx"">", html)
        Assert.Contains("<a href=""find.aspx?q=x"">", html)
        Assert.DoesNotContain("sm=", html)
    End Sub

    <Fact>
    Public Sub ChildLinkNumberSelectsThatChild()
        Dim m As New Menu()
        m.AddParent("A")
        ' A child with no link still takes a position, so News is 3, not 2.
        m.AddChild("Intro", "")
        m.AddChild("News", "news.aspx")
        Assert.Contains("<a href=""news.aspx?sm=3"">", m.HTML())
        m.SelectedIndex = 3
        Dim html As String = m.HTML()
        Assert.Contains("class=""SM_cs" & Suffix(html) & """", ItemDiv(html, "News"))
        Assert.Contains("class=""SM_c" & Suffix(html) & """", ItemDiv(html, "Intro"))
    End Sub

    <Fact>
    Public Sub SettingsReachTheStyleSheetAndScript()
        Dim m As New Menu()
        m.Width = 240
        m.SubHeight = 80
        m.CanClose = True
        m.Speed_TimeInterval = 20
        m.Speed_Step = 7
        m.Style_Parent = "color:red"
        m.Style_Child = "color:green"
        m.Style_ChildrenBox = "background:yellow"
        m.Style_Border = "2px dotted blue"
        m.Image_Child = "c.gif"
        m.Image_ChildOver = "co.gif"
        ' The third argument of AddParent reaches the script as a height for that parent: Tall
        ' gets SMpoc2 with 150, while Short, given none, uses SMpoc.
        m.AddParent("Tall", "", "150")
        m.AddChild("Leaf", "leaf.aspx")
        m.AddParent("Short")
        Dim html As String = m.HTML()
        Dim n As String = Suffix(html)
        Assert.Contains(".SM_p" & n & " {width:240; position:relative; top:0;border-top:2px dotted blue; color:red;}", html)
        Assert.Contains(".SM_c" & n & " {width:240; border-top:2px dotted blue; color:green;}", html)
        Assert.Contains(".SM_cb" & n & " {background:yellow;}", html)
        ' SubHeight, Speed_TimeInterval, Speed_Step and CanClose map in that order to the script's
        ' open height, speed, step and close flag.
        Assert.Contains(" var SMheightToOpen" & n & " = 80; var SMspeed" & n & " = 20; var SMstep" & n & " = 7; var SMableToCloseSub" & n & " = true;", html)
        Assert.Contains("onclick='SMpoc2" & n & "(""SM" & n & "1Sub"", 150)'", html)
        Assert.Contains("onclick='SMpoc" & n & "(""SM" & n, ItemDiv(html, "Short"))
        ' On hover a child swaps in the over class and Image_ChildOver, while its img starts out
        ' with Image_Child.
        Assert.Contains("SMcs" & n & "(this, ""SM_co" & n & """, ""co.gif"")", ItemDiv(html, "Leaf"))
        Assert.Contains("<img id=""SM" & n, ItemDiv(html, "Leaf"))
        Assert.Contains("src=""c.gif""", ItemDiv(html, "Leaf"))
    End Sub

    <Fact>
    Public Sub HoverHandlersAreLeftOutWhenTheHoverLookIsTheSame()
        Dim m As New Menu()
        ' Making the over look match the normal one drops onmouseover from parents and children
        ' alike.
        m.Style_ParentOver = m.Style_Parent
        m.Image_ChildOver = m.Image_Child
        m.AddParent("A")
        m.AddChild("A1", "a1.aspx")
        m.AddParent("B")
        Dim html As String = m.HTML()
        Assert.DoesNotContain("onmouseover", ItemDiv(html, "A"))
        Assert.DoesNotContain("onmouseover", ItemDiv(html, "B"))
        Assert.DoesNotContain("onmouseover", ItemDiv(html, "A1"))
        ' Changing only the child's over image brings its handler back.
        m.Image_ChildOver = "over.gif"
        Assert.Contains("onmouseover", ItemDiv(m.HTML(), "A1"))
    End Sub

    <Fact>
    Public Sub MenuOfLinkedParentsNearItsCapacityRenders()
        Dim m As New Menu()
        For i As Integer = 1 To 19
            m.AddParent("P" & i, "p" & i & ".aspx")
        Next
        Dim html As String = m.HTML()
        Assert.Contains("<a href=""p19.aspx?sm=19"">", html)
        ' The closing table shows that rendering ran to the end.
        Assert.Contains("</table>", html)
    End Sub
End Class
