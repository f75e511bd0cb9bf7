using System;
using System.Windows.Data;
using System.Windows;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.Converters
{
    /// <summary>
    /// Converter that returns a style.
    /// </summary>
    public class MassLabelStyleConverter : IMultiValueConverter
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
            // Bindings are read by position: normal style, over-maximum style, mass, maximum mass.
            var style = values[0] as Style;
            var selectedStyle = values[1] as Style;

            var value = values[2] as ASMass;
            var maximum = values[3] as ASMass;

            // Without both masses there is nothing to compare, so the normal style is returned,
            // which may itself be null.
            if (value == null || maximum == null)
            {
                return style;
            }


            //If we don't have any styles
            if (style == null && selectedStyle == null)
            {
                return null;
            }
            //if the default style is null
            if (style == null)
            {
                // With only one style bound, that style is used whatever the masses are.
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
