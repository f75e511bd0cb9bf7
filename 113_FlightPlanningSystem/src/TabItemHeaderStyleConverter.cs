/*
 * WPF converter that maps a bool to a TextBlock style from MainWindowResources.xaml. True gives
 * the dispatched-flight style; false, null or any non-bool gives the normal style. ConvertBack
 * throws, so it works only for one-way bindings.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace FlightPlanningSystem
{
    public class TabItemHeaderStyleConverter : IValueConverter
    {
        #region Public methods

        /// <summary>
        /// Sets the style of the tab header item depending on the flight state.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The resource dictionary is loaded on every call.
            var dict = (ResourceDictionary)Application.LoadComponent(new System.Uri("/FlightPlanningSystem;component/MainWindowResources.xaml", UriKind.Relative));

            // Both checks are needed because a boxed value that is not a bool would make the cast
            // throw.
            if ((value is bool) && (bool)value)
            {
                return dict["TextBlockStyleDispatchedFlight"] as Style;    
            }
            else
            {
                return dict["TextBlockStyleNormal"] as Style;
            }
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
