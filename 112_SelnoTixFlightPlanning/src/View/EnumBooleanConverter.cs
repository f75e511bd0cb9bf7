/*
 * Maps an enum value to a boolean that is true when it equals the member named by the converter
 * parameter, and maps true back to that member.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace SelnoTix.FlightPlanning.View
{
    public class EnumBooleanConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            string parameterString = parameter as string;
            if (parameterString == null)
                return DependencyProperty.UnsetValue;

            // A value that matches no defined member yields UnsetValue rather than false.
            if (Enum.IsDefined(value.GetType(), value) == false)
                return DependencyProperty.UnsetValue;

            object parameterValue = Enum.Parse(value.GetType(), parameterString);

            return parameterValue.Equals(value);
        }
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            string parameterString = parameter as string;
            bool bvalue = (bool)value;

            // False or a missing parameter gives the member whose number is 0; if that parse
            // throws, UnsetValue is returned instead.
            if (parameterString == null || false == bvalue)
            {
                try
                {
                    return Enum.Parse(targetType, "0");
                }
                catch (Exception)
                {
                    return DependencyProperty.UnsetValue;
                }
            }
            else
            {
                return Enum.Parse(targetType, parameterString);
            }
        }
    }
}
