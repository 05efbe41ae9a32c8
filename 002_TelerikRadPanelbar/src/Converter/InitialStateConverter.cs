/*
 * Supplies design-time tools with a closed list of two string choices, "Expanded" and "Collapsed";
 * because both standard-values methods return true, a property using this converter offers only
 * those two values in a dropdown.
 */
using System;
using System.ComponentModel;
 
namespace Telerik.RadPanelbar.Converter
{
 public class InitialStateConverter : System.ComponentModel.TypeConverter
 {
  public InitialStateConverter()
  {
  }
	
  public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
  {
   string[] values;
   values = new string[]
    {
     "Expanded",
     "Collapsed",
    };
   return new System.ComponentModel.TypeConverter.StandardValuesCollection(values);
  }

  public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
  {
   return true;
  }

  public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
  {
   return true;
  }

 }
}
