/*
 * Makes a bound control visible only for a FixedComponentWindType and collapses it for other
 * IEWindType values. A value that is not an IEWindType, or is null, yields Binding.DoNothing,
 * which leaves the target untouched.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.FlightPlanning.Converters
{
    public class IsFixedWindTypeVisibilityConverter : IValueConverter
    {
        #region IValueConverter Members                
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(value is IEWindType))
                return Binding.DoNothing;

            return value is FixedComponentWindType ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
