/*
 * Multi-binding converter that shows an ASMass as text with no decimals. The first bound value is
 * the mass and the second is the unit; Pound is used when no unit is bound. Converting back is not
 * performed and returns null.
 */
using System;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.UIUtilities.Converters
{
    public class ASMassUnitConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // UnsetValue appears while a binding has no value yet, so it is treated like null.
            if (values[0] != null && values[0] != DependencyProperty.UnsetValue)
            {
                ASMass mass = values[0] as ASMass;
                if (mass == null)
                {
                    return Binding.DoNothing;
                }
                else
                {
                    if (values[1] != null && values[1] != DependencyProperty.UnsetValue)
                    {
                        // A bound unit that is not an IMassUnit makes this cast throw.
                        IMassUnit massUnit = (IMassUnit)values[1];
                        return mass.ToString(massUnit, 0);
                    }
                    else
                    {
                        // A fresh Pound is the fallback when the unit binding has no value.
                        return mass.ToString(new Pound(), 0);
                    }
                }
            }

            return Binding.DoNothing;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }

        #endregion
    }
}
