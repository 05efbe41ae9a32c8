/*
 * Builds a throwaway ASP.NET site in a temp folder and tests the control by rendering real pages
 * in it. PanelbarSite copies the control's assembly and this test assembly into bin, writes XML
 * content files and several pages, then starts a separate application domain hosting PageHost.
 * Tests call PageHost.Get, which runs a request through HttpRuntime in that domain and returns the
 * rendered HTML as a string. The tests then match that HTML with regular expressions. xUnit
 * creates one PanelbarSite for the test class through IClassFixture and disposes it afterwards,
 * which deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Hosting;
using Xunit;

/// <summary>
/// Serves pages from a site folder in an ASP.NET application domain of its own.
/// </summary>
public class PageHost : MarshalByRefObject
{
 /// <summary>
 /// Runs inside the hosted domain, so the page is compiled and executed there; the empty query
 /// string requests the page plainly, and the response body is collected in the StringWriter.
 /// </summary>
 public string Get(string page)
 {
  StringWriter output = new StringWriter();
  HttpRuntime.ProcessRequest(new SimpleWorkerRequest(page, "", output));
  return output.ToString();
 }

 /// <summary>
 /// A null lease lets the remoting proxy live indefinitely, so the host is not disconnected between
 /// tests that run far apart.
 /// </summary>
 public override object InitializeLifetimeService()
 {
  return null;
 }
}

/// <summary>
/// A site whose bin/ holds the built control, with pages that place it as a web form does.
/// </summary>
public class PanelbarSite : IDisposable
{
 /// <summary>
 /// The Guid in "N" format gives each fixture its own folder, so parallel or leftover runs do not
 /// collide.
 /// </summary>
 public readonly string Folder = Path.Combine(Path.GetTempPath(), "panelbar-site-" + Guid.NewGuid().ToString("N"));
 public readonly PageHost Host;

 public PanelbarSite()
 {
  Directory.CreateDirectory(Path.Combine(Folder, "bin"));
  // The control's assembly must be in bin for the Register directive to resolve, and PageHost's
  // assembly must be there for CreateApplicationHost to load the host type in the new domain.
  foreach (Type type in new[] { typeof(Telerik.RadPanelbar.RadPanelbar), typeof(PageHost) })
   File.Copy(type.Assembly.Location, Path.Combine(Folder, "bin", Path.GetFileName(type.Assembly.Location)));
  // Two headers, Fruit with two items and Vegetables with one; Pear has no Href so the no-link
  // rendering is exercised.
  File.WriteAllText(Path.Combine(Folder, "content.xml"),
   "<Panelbar><Header Text=\"Fruit\"><Item Text=\"Apple\" Href=\"apple.aspx\" /><Item Text=\"Pear\" /></Header>" +
   "<Header Text=\"Vegetables\"><Item Text=\"Leek\" Href=\"leek.aspx\" /></Header></Panelbar>");
  // The Header here has no Text, which Invalid.aspx relies on to reach the "Content file is not
  // valid" message.
  File.WriteAllText(Path.Combine(Folder, "invalid.xml"), "<Panelbar><Header><Item Text=\"Apple\" /></Header></Panelbar>");
  // Every colour gets a distinct value so each one can be traced to its own spot in the output;
  // Page_Init hooks PreRender so the test can see the event still fires.
  Write("Bar.aspx", "<script runat=\"server\">void Page_Init(object s, EventArgs e) { Bar.PreRender += delegate { Response.Write(\"Bar PreRender raised\"); }; }</script>" +
   "<form runat=\"server\"><rad:RadPanelbar ID=\"Bar\" runat=\"server\" ContentFile=\"~/content.xml\" Width=\"300px\"" +
   " HeaderColor=\"#112233\" HeaderBackGroundColor=\"#223344\" HeaderBackGroundColorOver=\"#334455\" ItemColor=\"#445566\"" +
   " ItemColorOver=\"#556677\" ItemBackGroundColor=\"#667788\" MenuBorderColor=\"#778899\" ItemFont-Italic=\"true\" /></form>");
  Write("Two.aspx", "<form runat=\"server\"><rad:RadPanelbar ID=\"First\" runat=\"server\" ContentFile=\"~/content.xml\" />" +
   "<rad:RadPanelbar ID=\"Second\" runat=\"server\" ContentFile=\"~/content.xml\" /></form>");
  // A ContentFile of one space drives the "property not set" message.
  Write("Blank.aspx", "<form runat=\"server\"><rad:RadPanelbar ID=\"Bar\" runat=\"server\" ContentFile=\" \" /></form>");
  Write("Missing.aspx", "<form runat=\"server\"><rad:RadPanelbar ID=\"Bar\" runat=\"server\" ContentFile=\"~/nothing.xml\" /></form>");
  Write("Invalid.aspx", "<form runat=\"server\"><rad:RadPanelbar ID=\"Bar\" runat=\"server\" ContentFile=\"~/invalid.xml\" /></form>");
  // The bar sits outside any server form, to reach the form-required message.
  Write("NoForm.aspx", "<rad:RadPanelbar ID=\"Bar\" runat=\"server\" ContentFile=\"~/content.xml\" />");
  Host = (PageHost)ApplicationHost.CreateApplicationHost(typeof(PageHost), "/", Folder);
 }

 private void Write(string page, string body)
 {
  // Each page gets the C# Page directive and maps the rad prefix to the control's namespace and
  // assembly.
  File.WriteAllText(Path.Combine(Folder, page), "<%@ Page Language=\"C#\" %>\n" +
   "<%@ Register TagPrefix=\"rad\" Namespace=\"Telerik.RadPanelbar\" Assembly=\"RadPanelbar\" %>\n" +
   "<html><body>" + body + "</body></html>");
 }

 public void Dispose()
 {
  Directory.Delete(Folder, true);
 }
}

public class PanelbarPageTests : IClassFixture<PanelbarSite>
{
 private readonly PageHost host;

 public PanelbarPageTests(PanelbarSite site)
 {
  host = site.Host;
 }

 [Fact]
 public void RendersTheContentFileInTheControlsColours()
 {
  string html = host.Get("Bar.aspx");
  // Captures the id passed to the header's toggle call and requires, via the backreference, that
  // the next section div carries that same id, starts hidden and uses ItemBackGroundColor.
  Assert.Matches("<div[^>]*class=\"HeaderBar\"[^>]*onclick=\"RadPanelbarToggle\\('(\\w+)'\\)[^>]*>\\s*Fruit\\s*</div>\\s*<div id=\"\\1\" class=\"SectionBar\" style=\"display:none;background-color:#667788\">", html);
  Assert.Matches("<a class=\"ItemBar\" href=\"apple.aspx\">\\s*Apple\\s*</a>", html);
  // Pear has no Href, so its anchor must render without an href attribute.
  Assert.Matches("<a class=\"ItemBar\">\\s*Pear\\s*</a>", html);
  Assert.Matches(">\\s*Vegetables\\s*</div>", html);
  Assert.Matches("<a class=\"ItemBar\" href=\"leek.aspx\">\\s*Leek\\s*</a>", html);
  Assert.Contains("style=\"width:300px;", html);
  // Verdana and 9pt are not set on the page, so they come from the control's own defaults.
  Assert.Matches("\\.HeaderBar \\{[^}]*font-family: Verdana; font-size: 9pt;[^}]*color: #112233; background-color: #223344; border: 1px solid #778899;", html);
  Assert.Matches("\\.HeaderBar:hover \\{ background-color: #334455;", html);
  Assert.Matches("\\.ItemBar \\{[^}]*font-size: 8pt; font-weight: normal; font-style: italic;[^}]*color: #445566;", html);
  Assert.Matches("\\.ItemBar:hover \\{ color: #556677;", html);
  // Script variables are suffixed with the control ID "Bar"; menuBorderColorOver shows #334455,
  // the value given as HeaderBackGroundColorOver.
  Assert.Contains("var menuBorderColorBar = \"#778899\"; var menuBorderColorOverBar = \"#334455\"; " +
   "var headerBackGroundColorBar = \"#223344\"; var headerBackGroundColorOverBar = \"#334455\"; " +
   "var itemBackGroundColorBar = \"#667788\"; var menuBorderWidthBar = 1;", html);
  Assert.Contains("onmouseover=\"RadPanelbarHeaderOver(this, 'Bar')\"", html);
  Assert.Contains("function RadPanelbarHeaderOver(", html);
  Assert.Contains("Bar PreRender raised", html);
 }

 [Fact]
 public void TwoBarsShareOneScriptAndKeepTheirIdsApart()
 {
  string html = host.Get("Two.aspx");
  // The toggle script must be emitted once per page, not once per bar.
  Assert.Single(Regex.Matches(html, "function RadPanelbarToggle\\("));
  // First sets no colours, so #d13434 is the header background the control falls back to.
  Assert.Contains("var headerBackGroundColorFirst = \"#d13434\"", html);
  Assert.Contains("var menuBorderWidthSecond = 0;", html);
  Assert.Contains(".HeaderFirst {", html);
  Assert.Contains(".HeaderSecond {", html);
  MatchCollection ids = Regex.Matches(html, " id=\"([^\"]+)\"");
  // Comparing the number of id attributes with the number of distinct ids fails on any duplicate
  // across the two bars.
  Assert.Equal(ids.Count, new System.Collections.Generic.HashSet<string>(ids.Cast<Match>().Select(m => m.Groups[1].Value)).Count);
  // Pins the total of RadPanelbar-prefixed ids for both bars at exactly 10.
  Assert.Equal(10, ids.Cast<Match>().Count(m => m.Groups[1].Value.StartsWith("RadPanelbar")));
 }

 [Theory]
 [InlineData("Blank.aspx", "ContentFile property not set!")]
 [InlineData("Missing.aspx", "ContentFile not found or XML file not valid! Details: <br>")]
 [InlineData("Invalid.aspx", "Content file is not valid! Details: ")]
 [InlineData("NoForm.aspx", "Please, place the RadPanelbar control into a server form control!")]
 public void ErrorPathsRenderTheirMessage(string page, string message)
 {
  string html = host.Get(page);
  // The message is escaped so it is matched literally, and it must follow the red styling.
  Assert.Matches("color:red\">\\s*" + Regex.Escape(message), html);
  // No header bar may be rendered once an error message is shown.
  Assert.DoesNotContain("class=\"HeaderBar\"", html);
 }
}
