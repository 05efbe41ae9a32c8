/*
 * Validates a valid and an invalid document against the control's embedded schema on two threads
 * at once, 50 times each. It counts results that go the wrong way, and both counts must stay zero,
 * so validation results must not leak between concurrent calls.
 */
using System.IO;
using System.Resources;
using System.Threading;
using System.Xml;
using Telerik.RadPanelbar;
using Xunit;

public class PanelbarUtilitiesTests
{
 private static XmlTextReader Schema()
 {
  ResourceManager rm = new ResourceManager("Telerik.RadPanelbar.RadPanelbarData", typeof(RadPanelbar).Assembly);
  // A fresh reader is built on every call because a reader is consumed once validation has read
  // it.
  return new XmlTextReader(new MemoryStream((byte[])rm.GetObject("PanelbarSchema")));
 }

 [Fact]
 public void ValidationsOnTwoThreadsKeepTheirOwnResults()
 {
  XmlDocument valid = new XmlDocument();
  valid.LoadXml("<Panelbar><Header Text=\"Fruit\"><Item Text=\"Apple\" /></Header></Panelbar>");
  XmlDocument invalid = new XmlDocument();
  // 200 Items without Text inside a Header without Text.
  invalid.LoadXml("<Panelbar><Header>" + string.Concat(System.Linq.Enumerable.Repeat("<Item />", 200)) + "</Header></Panelbar>");
  int invalidPassed = 0;
  Thread other = new Thread(() =>
  {
   for (int i = 0; i < 50; i++)
    if (PanelbarUtilities.IsValidXML(invalid, Schema()))
     invalidPassed++;
  });
  other.Start();
  int validFailed = 0;
  for (int i = 0; i < 50; i++)
   if (!PanelbarUtilities.IsValidXML(valid, Schema()))
    validFailed++;
  // Join also makes invalidPassed, written only by the other thread, visible here before it is
  // asserted.
  other.Join();
  Assert.Equal(0, validFailed);
  Assert.Equal(0, invalidPassed);
 }
}
