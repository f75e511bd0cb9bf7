using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.Domain.Airport.Validation;

namespace SelnoTix.UIUtilities.AirportSelectability
{
    /// <summary>
    /// The text colour of an airport by its selectability: black when its runways suffice, red when they are too
    /// short for the aircraft.
    /// </summary>
    public class SelectabilityStatusToColorConverter : IValueConverter
    {
        public object Convert(object value)
        {
            return value is AirportSelectabilityStatus status && status == AirportSelectabilityStatus.InvalidRunwayLength
                ? Brushes.Red
                : Brushes.Black;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture) => Convert(value);

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
