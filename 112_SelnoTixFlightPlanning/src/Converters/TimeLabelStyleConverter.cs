using System;
using System.Windows.Data;
using System.Windows;
using System.Globalization;

namespace SelnoTix.FlightPlanning.Converters
{
    /// <summary>
    /// Converter that returns a style.
    /// </summary>
    public class TimeLabelStyleConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        /// <summary>
        /// Convert
        /// </summary>
        /// <param name="values"></param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Bindings are read by position: normal style, over-maximum style, time, maximum time.
            var style = values[0] as Style;
            var selectedStyle = values[1] as Style;

            // A missing or non-TimeSpan value becomes zero, so a missing time never exceeds a
            // maximum of zero or more.
            var value = values[2] as TimeSpan? ?? default(TimeSpan);
            // A missing maximum stays null, so no time, for example 00:05, picks
            // the over-maximum style.
            var maximum = values[3] as TimeSpan?;

            //If we don't have any styles
            if (style == null && selectedStyle == null)
            {
                return null;
            }
            //if the default style is null
            if (style == null)
            {
                return selectedStyle;
            }
            //if the selected style is null
            if (selectedStyle == null)
            {
                return style;
            }

            //Compare and return the selected style if the value is higher than the maximum
            if (value > maximum)
            {
                return selectedStyle;
            }

            //... otherwise return the normal style
            return style;
        }

        #endregion

        /// <summary>
        /// Convert back not implemented, but is required by interface.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="targetTypes"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

}
