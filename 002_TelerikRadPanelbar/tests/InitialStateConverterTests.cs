/*
 * Checks that the converter offers a fixed, exclusive list of exactly two standard values,
 * Expanded then Collapsed, even when given no context.
 */
using System.Linq;
using Telerik.RadPanelbar.Converter;
using Xunit;

public class InitialStateConverterTests
{
 [Fact]
 public void OffersOnlyExpandedAndCollapsed()
 {
  InitialStateConverter converter = new InitialStateConverter();
  Assert.True(converter.GetStandardValuesSupported(null));
  Assert.True(converter.GetStandardValuesExclusive(null));
  Assert.Equal(new[] { "Expanded", "Collapsed" }, converter.GetStandardValues(null).Cast<string>());
 }
}
