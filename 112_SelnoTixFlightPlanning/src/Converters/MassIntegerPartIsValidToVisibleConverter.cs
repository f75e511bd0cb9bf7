using System;
using System.Globalization;
using System.Windows.Data;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Windows;

namespace SelnoTix.FlightPlanning.Converters
{
    /// <summary>
    /// Convert to visibility. if value is true return Visibility.Visible
    /// </summary>
    public class MassIntegerPartIsValidToVisibleConverter : IMultiValueConverter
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
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // Only the first two bindings are read, the mass and its maximum; anything that is not
            // an ASMass counts as missing.
            var value = values[0] as ASMass;
            var maximum = values[1] as ASMass;

            // With either mass missing the target keeps its current visibility rather than being
            // hidden.
            if (value == null || maximum == null)
            {
                return Binding.DoNothing;
            }
            // Both masses are compared in pounds with zero decimals, so a value only a fraction of
            // a pound over the maximum stays visible when it rounds to the same integer.
            double valueIntegerPart = value.In<Pound>(0);
            double maximumIntegerPart = maximum.In<Pound>(0);

            // A value equal to the maximum is still shown; only a strictly larger one collapses.
            if (valueIntegerPart > maximumIntegerPart)
            {
                return Visibility.Collapsed;
            }

            return Visibility.Visible;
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
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            // The converter only feeds one-way bindings.
            throw new NotSupportedException();
        }
    }
}
