/*
 * Maps a border-intersection item type to WPF visibility for bindings: only Country and
 * WayPointCountryCrossing items are shown, every other type is collapsed, and converting back
 * throws.
 */
using System;
using System.Windows;
using System.Globalization;
using System.Windows.Data;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.FlightPlanning.View;

namespace SelnoTix.FlightPlanning.BorderIntersection
{
    public class BorderIntersectionItemTypeToVisibilityConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The bound value must be a boxed BorderIntersectionItemType; null or any other type
            // makes the cast throw instead of falling back to Collapsed.
            bool isCountry = (BorderIntersectionItemType)value == BorderIntersectionItemType.Country ||
                             (BorderIntersectionItemType)value == BorderIntersectionItemType.WayPointCountryCrossing;
            if (isCountry)
                return Visibility.Visible;
            else 
                return Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
