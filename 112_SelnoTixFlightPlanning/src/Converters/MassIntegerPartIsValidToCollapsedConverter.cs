/*
 * Multi-binding converter that shows a control only when the first mass (takeoff) is strictly
 * heavier than the second (landing), comparing both in pounds; equal masses collapse it, and
 * converting back throws.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.Converters
{
    public class MassIntegerPartIsValidToCollapsedConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // values must hold at least two entries; a null or non-ASMass value in either slot
            // returns Binding.DoNothing and leaves the visibility unchanged.
            var takeoffMass = values[0] as ASMass;
            var landingMass = values[1] as ASMass;

            if (takeoffMass == null || landingMass == null)
                return Binding.DoNothing;

            double takeoffMassInPound = takeoffMass.In<Pound>(0);
            double landingMassInPound = landingMass.In<Pound>(0);

            if (takeoffMassInPound > landingMassInPound)
                return Visibility.Visible;
            else
                return Visibility.Collapsed;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }


        #endregion
    }
}
