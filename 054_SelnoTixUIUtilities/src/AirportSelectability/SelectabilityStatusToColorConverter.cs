using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.Domain.Airport.Validation;

namespace SelnoTix.UIUtilities.AirportSelectability
{
    /// <summary>
    /// The text colour of an airport by its selectability: red when its runways are too short for
    /// the aircraft, black otherwise (also when no airport is given).
    /// </summary>
    public class SelectabilityStatusToColorConverter : IValueConverter
    {
        public object Convert(object value)
        {
            if (value is AirportSelectabilityStatus status && status == AirportSelectabilityStatus.InvalidRunwayLength)
            {
                return Brushes.Red;
            }
            return Brushes.Black;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Convert(value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
