/*
 * Renders a collapsible panel bar from an XML content file named by ContentFile. OnPreRender
 * registers a browser-specific client script once per page, but only when the control sits inside
 * an HtmlForm. Render writes a style block, built from an embedded CSS template whose placeholders
 * are filled from the color and font properties. It then writes the menu HTML: the content file is
 * loaded, checked against an embedded schema and transformed by an embedded XSLT, and per-instance
 * script variables are prefixed to the result. Most color getters fall back to fixed defaults when
 * empty, and the application path, enclosing form and client ID are computed lazily and cached.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Xsl;


namespace Telerik.RadPanelbar
{
 [
   ToolboxData("<{0}:RadPanelbar Runat=server></{0}:RadPanelbar>"),
   ToolboxBitmap(typeof(Bitmap)),
   ParseChildren(false),
   PersistChildren(false),
   Designer("Telerik.RadPanelbar.Design.PanelbarDesigner, RadPanelbar"),
   Description("Telerik RadPanelbar")
 ]
 public sealed class RadPanelbar : WebControl
 {
  //PRIVATE MEMBERS
  private string _panelbarID="";
  /// <summary>
  /// Width is kept in this field and not in the base control's style; the overriding Width property
  /// reads and writes only this.
  /// </summary>
  private Unit _panelbarWidth = Unit.Pixel(200);
  private Color _headerColor = Color.White;
  /// <summary>
  /// 209,52,52 is hex D1,34,34, matching the "#D13434" default declared on HeaderBackGroundColor;
  /// its getter restores this value whenever the field is Color.Empty.
  /// </summary>
  private Color _headerBackGroundColor = Color.FromArgb(209,52,52);
  private Color _headerBackGroundColorOver = Color.FromArgb(0,21,117);
  /// <summary>
  /// Empty means no border: the CSS gets "0px solid white" and the script variable menuBorderWidth
  /// is set to 0.
  /// </summary>
  private Color _menuBorderColor = Color.Empty;
  /// <summary>
  /// While empty, MenuBorderColorOver returns the header hover background color instead.
  /// </summary>
  private Color _menuBorderColorOver = Color.Empty;
  private Color _itemColor= Color.FromArgb(0,21,117);
  private Color _itemColorOver= Color.FromArgb(209,52,52);
  private Color _itemBackGroundColor= Color.White;
  /// <summary>
  /// Null until the first read of HeaderFont, which creates the default font.
  /// </summary>
  private FontInfo _headerFont=null;
  private FontInfo _itemFont=null;
  /// <summary>
  /// "" marks the path as not yet computed; once computed it always ends in "/".
  /// </summary>
  private string _applicationPath = "";
  private Control _radPanelbarForm = null;
  private string _contentFile = "";
 
  //PUBLIC PROPERTIES

  [
   DefaultValue(""),
   Category("Panelbar Settings"),
   Description("Specifies the relative path to the RadPanelbar contents XML file." ),
   Bindable(true),
   Browsable(true)
  ]
  public string ContentFile 
  {
   get 
   { 
    return _contentFile; 
   }
   set 
   { 
    _contentFile = value;
   }
  }

  [
   DefaultValue(typeof(Unit), "200px"),
   Category("Panelbar Settings"), 
   Description("Specifies the width of the RadPanelbar."),
   TypeConverter(typeof(UnitConverter)),
   Bindable(true),
   Browsable(true)
  ]
  public override Unit Width 
  {
   get 
   { 
    return _panelbarWidth; 
   }
   set 
   { 
    _panelbarWidth = value; 
   }
  }


  [
   DefaultValue(typeof(Unit), ""),
   Category(""), 
   Description("Specifies the height of the RadPanelbar."),
   TypeConverter(typeof(UnitConverter)),
   Bindable(false),
   Browsable(false)
  ]
  public override Unit Height 
  {
   get 
   { 
    // Height is passed through to the base control and hidden from the property browser.
    return base.Height; 
   }
   set 
   { 
    base.Height = value; 
   }
  }

  [
   DefaultValue(typeof(Color), "White"),
   Category("Panelbar Settings"),
   Description("Specifies the background color of the RadPanelbar."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color ItemBackGroundColor 
  {
   get 
   { 
    // Setting Color.Empty does not stick: the next read restores white, so the rendered color is
    // never the empty value.
    if(_itemBackGroundColor.IsEmpty)
     _itemBackGroundColor = Color.White;
    return _itemBackGroundColor; 
   }
   set 
   { 
    _itemBackGroundColor = value; 
   }
  }


  [
   DefaultValue(typeof(Color), ""),
   Category("Panelbar Settings"), 
   Description("Specifies the color of the RadPanelbar border."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color MenuBorderColor 
  {
   get 
   { 
    return _menuBorderColor; 
   }
   set 
   { 
    _menuBorderColor = value; 
   }
  }

  [
   DefaultValue(typeof(Color), "#646697"),
   Category("Panelbar Settings"), 
   Description("Specifies the color of the RadPanelbar border when mouse cursor is over the header."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color MenuBorderColorOver 
  {
   get 
   { 
    // The stored field is returned directly, not the HeaderBackGroundColorOver property, so its
    // empty-value fallback is not applied on this path.
    if(_menuBorderColorOver.IsEmpty)
     return _headerBackGroundColorOver;
    return _menuBorderColorOver; 
   }
   set 
   { 
    _menuBorderColorOver = value; 
   }
  }

  [
   DefaultValue(""),
   Category("Panelbar Settings"), 
   Description("Specifies the RadPanelbar header font."),
   Bindable(true),
   Browsable(true),
   DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
   PersistenceMode(PersistenceMode.Attribute)
  ]
  public FontInfo HeaderFont 
  {
   get 
   { 
    // There is no setter; callers change Name, Size, Bold and so on through the returned FontInfo,
    // which is persisted as sub-attributes. A throwaway Style is created only to obtain a FontInfo
    // owned by it.
    if(_headerFont==null)
    {
     Style sty = new Style();
     sty.Font.Name="Verdana";
     sty.Font.Size = FontUnit.Parse("9pt");
     _headerFont=sty.Font;
    }
    return _headerFont; 
   }
  }


  [
   DefaultValue(typeof(Color), "White"),
   Category("Panelbar Settings"), 
   Description("Specifies the forecolor of the RadPanelbar header."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color HeaderColor 
  {
   get 
   { 
    if(_headerColor.IsEmpty)
     _headerColor = Color.White;
    return _headerColor; 
   }
   set 
   { 
    _headerColor = value; 
   }
  }


  [
   DefaultValue(typeof(Color), "#D13434"),
   Category("Panelbar Settings"), 
   Description("Specifies the background color of the RadPanelbar header."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color HeaderBackGroundColor 
  {
   get 
   { 
    if(_headerBackGroundColor.IsEmpty)
     _headerBackGroundColor = Color.FromArgb(209,52,52);
    return _headerBackGroundColor; 
   }
   set 
   { 
    _headerBackGroundColor = value; 
   }
  }

  [
   DefaultValue(typeof(Color), "#001575"),
   Category("Panelbar Settings"), 
   Description("Specifies the background color of the RadPanelbar header when mouse cursor is over it."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color HeaderBackGroundColorOver 
  {
   get 
   { 
    if(_headerBackGroundColorOver.IsEmpty)
     _headerBackGroundColorOver = Color.FromArgb(0,21,117);
    return _headerBackGroundColorOver; 
   }
   set 
   { 
    _headerBackGroundColorOver = value; 
   }
  }

  [
   DefaultValue(""),
   Category("Panelbar Settings"), 
   Description("Specifies the RadPanelbar item font."),
   Bindable(true),
   Browsable(true),
   DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
   PersistenceMode(PersistenceMode.Attribute)
  ]
  public FontInfo ItemFont 
  {
   get 
   { 
    // Same lazy default as HeaderFont, but 8pt.
    if(_itemFont==null)
    {
     Style sty = new Style();
     sty.Font.Name="Verdana";
     sty.Font.Size = FontUnit.Parse("8pt");
     _itemFont=sty.Font;
    }
    return _itemFont; 
   }
  }

  [
   DefaultValue(typeof(Color), "#001575"),
   Category("Panelbar Settings"), 
   Description("Specifies the color of RadPanelbar item."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color ItemColor 
  {
   get 
   { 
    if(_itemColor.IsEmpty)
     _itemColor = Color.FromArgb(0,21,117);
    return _itemColor; 
   }
   set 
   { 
    _itemColor = value; 
   }
  }

  [
   DefaultValue(typeof(Color), "#D13434"),
   Category("Panelbar Settings"), 
   Description("Specifies the color of RadPanelbar item when mouse cursor is over it."),
   Bindable(true),
   Browsable(true),
   TypeConverter(typeof(WebColorConverter))
  ]
  public Color ItemColorOver 
  {
   get 
   { 
    if(_itemColorOver.IsEmpty)
     _itemColorOver = Color.FromArgb(209,52,52);
    return _itemColorOver; 
   }
   set 
   { 
    _itemColorOver = value; 
   }
  }

  //PRIVATE PROPERTIES

  private string applicationPath
  {
   get
   {
    // Example: ApplicationPath "/shop" becomes "/shop/", while "/" stays "/". If Request is null
    // the field is still "", and "" != "/" makes it "/".
    if(_applicationPath == "")
    {
     EnsureChildControls();
     if(Page.Request != null)
     {
      _applicationPath = Page.Request.ApplicationPath;
     }
     if(_applicationPath != "/")
     {
      _applicationPath += "/";
     }
    }
    return _applicationPath;
   }
  }

  private Control radPanelbarForm
  {
   get
   {
    if(_radPanelbarForm==null)
    {
     // The loop walks up the parents, matching on the type name "HtmlForm". A null result is not
     // cached, so the walk repeats on every read until a form is found.
     Control tmpCont=this.Parent;
     while (tmpCont!=null)
     {
      string tmpName = tmpCont.GetType().Name;
      if(tmpName=="HtmlForm")
      {
       _radPanelbarForm=tmpCont;
       break;
      }
      else
       tmpCont = tmpCont.Parent;
     }
    }
    return _radPanelbarForm;
   }
  }

  private string PanelbarID
  {
   get
   {
    if(_panelbarID=="")
    {
     // Example: UniqueID "Main:Bar1" becomes "Bar1" prefixed by "Main", giving "MainBar1". The
     // result suffixes CSS placeholders and script variable names, so several panelbars on one
     // page get distinct identifiers.
     _panelbarID = UniqueID.Replace(":","");
    }
    return _panelbarID;
   }
  }

  //PRIVATE METHODS

  private string BuildPanelbarProperties(string theString)
  {
   if(MenuBorderColor.IsEmpty)
   {
    theString = theString.Replace("<MenuBorder>", "0px solid white");
   }
   else
   {
    // A red border, for example, gives "1px solid #ff0000".
    theString = theString.Replace("<MenuBorder>", "1px solid " + PanelbarUtilities.ConvertColor(MenuBorderColor));
   }
   theString = theString.Replace("<HeaderFont>", PanelbarUtilities.GetFontStyleString(HeaderFont));
   theString = theString.Replace("<HeaderColor>", PanelbarUtilities.ConvertColor(HeaderColor));
   theString = theString.Replace("<HeaderBackGroundColor>", PanelbarUtilities.ConvertColor(HeaderBackGroundColor));
   theString = theString.Replace("<HeaderBackGroundColorOver>", PanelbarUtilities.ConvertColor(HeaderBackGroundColorOver));
   theString = theString.Replace("<ItemFont>", PanelbarUtilities.GetFontStyleString(ItemFont));
   theString = theString.Replace("<ItemColor>", PanelbarUtilities.ConvertColor(ItemColor));
   theString = theString.Replace("<ItemColorOver>", PanelbarUtilities.ConvertColor(ItemColorOver));
   theString = theString.Replace("<PanelbarID>",PanelbarID);
   // "~/" in the template becomes the cached application path; for example, "~/img/a.gif" becomes
   // "/shop/img/a.gif".
   theString = theString.Replace("~/", applicationPath);
   return theString;
  }

  private string BuildPanelbarStyle()
  {
   // The resource is read from the embedded RadPanelbarData set. If "PanelbarStyles" is missing,
   // the null cast reaches the MemoryStream constructor, which throws.
   System.Resources.ResourceManager rm = new System.Resources.ResourceManager("Telerik.RadPanelbar.RadPanelbarData",Assembly.GetExecutingAssembly());
   MemoryStream ms = new MemoryStream((byte[]) rm.GetObject("PanelbarStyles"));
   StreamReader sr = new StreamReader(ms);
   // Releasing here is fine because the byte array has already been wrapped in the stream.
   rm.ReleaseAllResources();
   return "<style media=\"all\" type=\"text/css\">"+BuildPanelbarProperties(sr.ReadToEnd())+"</style>";
  }
  
  private void BuildPanelbarScript()
  {
   // The same "IE" test also picks the script language attribute below, so the resource and the
   // language always agree.
   string tmpStrScrResource = (Page.Request.Browser.Browser=="IE")?"PanelbarScriptIE":"PanelbarScriptNS";
   System.Resources.ResourceManager rm = new System.Resources.ResourceManager("Telerik.RadPanelbar.RadPanelbarData",Assembly.GetExecutingAssembly());
   MemoryStream ms = new MemoryStream((byte[]) rm.GetObject(tmpStrScrResource));
   StreamReader sr = new StreamReader(ms);
   // The key matches the one checked in OnPreRender, so a page with several panelbars gets a
   // single script block.
   Page.RegisterClientScriptBlock("RadPanelbarScript", "<script language=\""+((Page.Request.Browser.Browser=="IE")?"JScript.Encode":"JavaScript")+"\">"+sr.ReadToEnd()+"</script>");
   rm.ReleaseAllResources();
  }

  private string BuildPanelbarHtml()
  {
   XmlDocument docXML = new XmlDocument();
   // With no resolver, loading does not fetch external DTDs or entities referenced by the content
   // file.
   docXML.XmlResolver = null;
   try
   {
    // ContentFile has already had "~/" rewritten in Render, so MapPath receives an
    // application-rooted path. Any load or parse error becomes a red inline message carrying the
    // exception text.
    docXML.Load(Page.Request.MapPath(ContentFile));
   }
   catch(Exception err)
   {
    return "<span style=\"font:normal 8pt MS Sans Serif;color:red\"> ContentFile not found or XML file not valid! Details: <br>" + err.Message + "</span>";
   }
 
   System.Resources.ResourceManager rm = new System.Resources.ResourceManager("Telerik.RadPanelbar.RadPanelbarData", System.Reflection.Assembly.GetExecutingAssembly());
   MemoryStream ms = new MemoryStream((byte[]) rm.GetObject("PanelbarSchema"));
   XmlTextReader xsdDoc = new XmlTextReader(ms);
   // The failure details come from the thread-static message set by the validation handler during
   // this call.
   if(!PanelbarUtilities.IsValidXML(docXML, xsdDoc))
   {
    xsdDoc.Close();
    rm.ReleaseAllResources();
    return "<span style=\"font:normal 8pt MS Sans Serif;color:red\">Content file is not valid! Details: " + PanelbarUtilities.message + "</span>";
   }
   else
   {
    // The form check runs only after validation succeeds, so invalid content is reported before a
    // missing form. Each early exit closes the schema reader and releases the resources.
    if(radPanelbarForm==null)
    {
     xsdDoc.Close();
     rm.ReleaseAllResources();
     return "<span style=\"font:normal 8pt MS Sans Serif;color:red\">Please, place the RadPanelbar control into a server form control!</span>";
    }
   }
   xsdDoc.Close();
   ms = new MemoryStream((byte[]) rm.GetObject("PanelbarTransform"));
   XmlTextReader xslDoc = new XmlTextReader(ms);
   rm.ReleaseAllResources();
   XslTransform xsl = new XslTransform();
   xsl.Load(xslDoc);
   xslDoc.Close();
 
   XsltArgumentList args = new XsltArgumentList();
   // Sections always start hidden; the transform receives "display:none" unconditionally.
   args.AddParam("InitialDisplay","","display:none");
   args.AddParam("PanelbarWidth","",Width.ToString());
   args.AddParam("ItemBackGroundColor","",PanelbarUtilities.ConvertColor(ItemBackGroundColor));
   args.AddParam("PanelbarID","",PanelbarID);
   // The inline style is passed only when non-empty, flattened to "key:value;" pairs such as
   // "margin:4px;".
   if(this.Style.ToString() != "")
   {
    args.AddParam("PanelbarStyle","",PanelbarUtilities.getStyleToString(this.Style));
   }
   args.AddParam("HeaderBackground","",PanelbarUtilities.ConvertColor(HeaderBackGroundColor));
   StringWriter res = new StringWriter();
   xsl.Transform(docXML, args, res);
 
   // Variables are suffixed with PanelbarID, as in menuBorderColorMainBar1. An empty
   // MenuBorderColor still converts to "#000000", but menuBorderWidth is 0 in that case.
   return "<script language=\"JavaScript\"> "+
    "var menuBorderColor"+PanelbarID+" = \""+PanelbarUtilities.ConvertColor(MenuBorderColor) + "\"; "+
    "var menuBorderColorOver"+PanelbarID+" = \"" + PanelbarUtilities.ConvertColor(MenuBorderColorOver) + "\"; "+
    "var headerBackGroundColor" + PanelbarID + " = \"" + PanelbarUtilities.ConvertColor(HeaderBackGroundColor) + "\"; "+
    "var headerBackGroundColorOver" + PanelbarID + " = \"" + PanelbarUtilities.ConvertColor(HeaderBackGroundColorOver) + "\"; "+
    "var itemBackGroundColor" + PanelbarID + " = \"" + PanelbarUtilities.ConvertColor(ItemBackGroundColor) + "\"; "+
    "var menuBorderWidth" + PanelbarID + " = " + (MenuBorderColor.IsEmpty?"0":"1") + ";" +
    "</script>" + res.ToString();

  }

  //METHODS

  protected override void OnPreRender(EventArgs e)
  {
   base.OnPreRender(e);
   // Registration is skipped outside a server form, matching BuildPanelbarHtml's refusal to render
   // there.
   if(radPanelbarForm!=null && !Page.IsClientScriptBlockRegistered("RadPanelbarScript"))
   {
    BuildPanelbarScript();
   }
  }

  protected override void Render(HtmlTextWriter output)
  {
   // Whitespace-only values count as unset.
   if(ContentFile.Trim() != "")
   {
    // The rewritten path is stored back into the property, which BuildPanelbarHtml then reads.
    ContentFile = ContentFile.Replace("~/", applicationPath);
    // The style block is written before the menu HTML, even when the HTML step returns an error
    // span.
    output.Write(BuildPanelbarStyle());
    output.Write(BuildPanelbarHtml());
   }
   else
   {
    output.Write("<span style=\"font:normal 8pt MS Sans Serif;color:red\">ContentFile property not set!</span>");
   }
   // -1 makes the response already expired, so browsers refetch the page instead of caching it.
   Page.Response.Expires = -1;
  }
 }
}
