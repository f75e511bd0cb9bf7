/*
 * WPF value converter that maps each of eight FuelLoadPolicyType values to its localized display
 * text from the Strings resources. The culture argument is not used; the text comes straight from
 * the resource properties. Input of any other type yields Binding.DoNothing, so the binding leaves
 * the target's current value in place. ConvertBack throws, which restricts this converter to
 * one-way bindings.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Globalization;
using System.Windows.Data;

namespace SelnoTix.FlightList.Converters {

  public class FuelPolicyTypeToStringConverter : IValueConverter  {

    public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
      if(value is FuelLoadPolicyType fuelPolicyType) {
        // Starting empty means an enum value outside the listed cases, such as a cast integer,
        // shows as blank text rather than failing.
        var output = "";
        switch (fuelPolicyType) {
          case FuelLoadPolicyType.Minimum:
            output = Strings.FlightListView_FuelPolicy_MinimumFuelPolicyValue;
            break;
          case FuelLoadPolicyType.TakeOffMass:
            output = Strings.FlightListView_FuelPolicy_TakeoffMassPolicyValue;
            break;
          case FuelLoadPolicyType.Manual:
            output = Strings.FlightListView_FuelPolicy_ManualFuelPolicyValue;
            break;
          case FuelLoadPolicyType.LandingMass:
            output = Strings.FlightListView_FuelPolicy_LandingMassPolicyValue;
            break;
          case FuelLoadPolicyType.ExtraAtDestination:
            output = Strings.FlightListView_FuelPolicy_ExtraAtDestinationPolicyValue;
            break;
          case FuelLoadPolicyType.LandingFuel:
            output = Strings.FlightListView_FuelPolicy_LandingFuelPolicyValue;
            break;
          case FuelLoadPolicyType.Company:
            output = Strings.FlightListView_FuelPolicy_CompanyFuelPolicyValue;
            break;
          case FuelLoadPolicyType.Maximum:
            output = Strings.FlightListView_FuelPolicy_MaximumFuelPolicyValue;
            break;
          default:
            break;
        }
        return (output);
      } else {
        return (Binding.DoNothing);
      }
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
      throw new NotImplementedException();
    }
  }
}
