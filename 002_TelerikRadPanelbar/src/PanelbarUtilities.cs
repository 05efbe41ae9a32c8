using System;
using System.IO;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using System.Xml.Schema;
 
namespace Telerik.RadPanelbar
{
 public sealed class PanelbarUtilities
 {
  private PanelbarUtilities(){}

  public static string getStyleToString(CssStyleCollection Style)
  {
   string style = "";
   foreach (string key in Style.Keys)
   {
    // Builds "key:value;" pairs. For example, width 10px and color red give
    // "width:10px;color:red;".
    style += key + ":" + Style[key] + ";";
   }
   return style;
  }

  /// <summary>
  /// Formats a colour as lowercase #rrggbb and ignores alpha. For example, (209,52,52) gives
  /// "#d13434" and (0,21,117) gives "#001575".
  /// </summary>
  public static string ConvertColor(Color webColor)
  {
   string tmpStrR=webColor.R.ToString("x");
   string tmpStrG=webColor.G.ToString("x");
   string tmpStrB=webColor.B.ToString("x");
   if(tmpStrR.Length==1)
       tmpStrR="0"+ tmpStrR;
   if(tmpStrG.Length==1)
       tmpStrG="0"+ tmpStrG;
   if(tmpStrB.Length==1)
       tmpStrB="0"+ tmpStrB;

   return "#" + tmpStrR + tmpStrG + tmpStrB;
  }

  public static string GetFontStyleString(FontInfo webFont)
  {
   // Only one text-decoration is written. Underline comes first, then strikeout, then overline.
   string theFont = "font-family: " + String.Join(", ", webFont.Names) + 
    "; font-size: " + webFont.Size.ToString() +"; font-weight: " + (webFont.Bold==true?"bold":"normal") + 
    "; font-style: " + (webFont.Italic==true?"italic":"normal") + "; text-decoration: "+ 
    (webFont.Underline==true?"underline ":
    (webFont.Strikeout==true?"line-through ":
     (webFont.Overline==true?"overline ":"none")));
   return theFont;
  }

  /// <summary>
  /// Validates by re-reading the document's OuterXml against the schema. Every error runs
  /// ValidateHandler, which clears the success flag and keeps only the last message.
  /// </summary>
  public static bool IsValidXML(XmlDocument xmlDoc, XmlTextReader xsdDoc)
  {
   validateSuccess = true;
   XmlSchemaCollection xsc= new XmlSchemaCollection();
   xsc.Add("",xsdDoc);
   // The text is read as it is, so characters outside ASCII reach the validator unchanged.
   StringReader sr=new StringReader(xmlDoc.OuterXml);
   XmlTextReader xr = new XmlTextReader(sr);
   // A null resolver would also keep the validator from the schema added above, so every node
   // would fail; this one resolves nothing outside, and an external DTD or schema is refused.
   XmlValidatingReader xsr = new XmlValidatingReader(xr);
   xsr.XmlResolver = new System.Xml.Resolvers.XmlPreloadedResolver(System.Xml.Resolvers.XmlKnownDtds.None);
   xsr.Schemas.Add(xsc);
   xsr.ValidationEventHandler += new ValidationEventHandler(ValidateHandler);
   // Reads to the end so that every node is validated.
   do{ }while(xsr.Read());
   xsr.Close();
   return validateSuccess;
  }

  /// <summary>
  /// The flag and message are kept per thread, so a request reads the result of its own validation.
  /// </summary>
  [ThreadStatic]
  public  static string message = "";
  [ThreadStatic]
  private  static bool validateSuccess; 
  public static  void ValidateHandler(object sender, ValidationEventArgs args)
  {
   validateSuccess=false;
   message = args.Message;
  }

 }
}
