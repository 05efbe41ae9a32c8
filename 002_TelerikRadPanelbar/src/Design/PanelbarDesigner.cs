/*
 * Produces the design-surface preview of a RadPanelbar. Initialize stores the component as the
 * panelbar, and GetDesignTimeHtml reads that panelbar's Width and colors to build a static sample
 * table of two section headers, each with two items, plus a trailing "..." row. The table is
 * rendered to a string and returned. Fixed placeholder text is shown for the empty and error
 * states.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Telerik.RadPanelbar;
 
namespace Telerik.RadPanelbar.Design
{
 public class PanelbarDesigner : System.Web.UI.Design.ControlDesigner
 {
  private RadPanelbar panelbar;
  string MenuSectionText = "Menu Section ";

  public PanelbarDesigner()
  {
  }

  public override bool AllowResize { get { return false; } }

  public override void Initialize(System.ComponentModel.IComponent component)
  {
   // The cast throws InvalidCastException for any other component; GetDesignTimeHtml relies on
   // this field being set first.
   this.panelbar =  (RadPanelbar)component;
   base.Initialize(component);
  }

  public override string GetDesignTimeHtml()
  {
   StringWriter sr = new StringWriter();
   HtmlTextWriter htmlTextWriter = new HtmlTextWriter(sr);
   Table table = new Table();
   table.Width = panelbar.Width;
   table.BackColor = panelbar.ItemBackGroundColor;
   TableRow tr;
   TableCell tc;
   // Both loops run for 1 and 2, giving "Menu Section 1", two items, "Menu Section 2" and two
   // items; with the ellipsis row that makes seven rows.
   for(int i=1;i<3;i++)
   {
    tr = new TableRow();
    tc = new TableCell();
    tc.BackColor = panelbar.HeaderBackGroundColor;
    tc.Style.Add("color", PanelbarUtilities.ConvertColor(panelbar.HeaderColor));
    tc.Text = MenuSectionText + i;
    tr.Cells.Add(tc);
    table.Rows.Add(tr);
    for(int j=1;j<3;j++)
    {
     tr = new TableRow();
     tc = new TableCell();
     tc.Style.Add("color", PanelbarUtilities.ConvertColor(panelbar.ItemColor));
     tc.Text = "Menu Item " + j;
     tr.Cells.Add(tc);
     table.Rows.Add(tr);
    }
   }
   tr = new TableRow();
   tc = new TableCell();
   tc.Style.Add("color", PanelbarUtilities.ConvertColor(panelbar.ItemColor));
   tc.Text = "...";
   tr.Cells.Add(tc);
   table.Rows.Add(tr);

   table.RenderControl(htmlTextWriter);
   return sr.ToString();
  }


  protected override string GetEmptyDesignTimeHtml()
  {
   return base.CreatePlaceHolderDesignTimeHtml("r.a.d.<b>panelbar</b>");
  }

  /// <summary>
  /// The exception is ignored, so the placeholder shows a fixed hint rather than the error text.
  /// </summary>
  protected override string GetErrorDesignTimeHtml(Exception e)
  {
   return base.CreatePlaceHolderDesignTimeHtml("There was an error rendering the control.<br>Check to make sure all properties are valid.");
  }

 }
}
