/*
 * Turns a FuelLoadPolicyType into a short label ending in a colon for four of its values,
 * returning an empty string for any other value and Binding.DoNothing when the input is not that
 * enum.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Globalization;
using System.Windows.Data;

namespace SelnoTix.FlightList.Converters {
  public class FuelPolicyTypeNameToStringConverter : IValueConverter {

    public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
      if(value is FuelLoadPolicyType fuelPolicyType) {
        var output = "";
        switch(fuelPolicyType) {
          case FuelLoadPolicyType.TakeOffMass:
            output = "Take off mass:";
            break;
          case FuelLoadPolicyType.LandingMass:
            output = "Landing mass:";
            break;
          case FuelLoadPolicyType.ExtraAtDestination:
            output = "Extra fuel:";
            break;
          case FuelLoadPolicyType.LandingFuel:
            output = "Landing fuel:";
            break;
          // Policies without a label here, such as Minimum or Manual, keep the empty string.
          default:
            break;
        }
        return (output);
      } else {
        return (System.Windows.Data.Binding.DoNothing);
      }
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
      // Conversion is one way only, so a TwoWay binding to this converter would throw.
      throw new NotImplementedException();
    }
  }
}
