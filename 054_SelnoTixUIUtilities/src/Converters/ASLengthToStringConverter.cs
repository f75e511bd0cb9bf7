/*
 * Formats an ASLength as text for binding and parses text back into a length. The output unit is
 * the unit in the converter parameter when one is given, otherwise the DefaultUnit property. The
 * number of decimals comes from the Decimals property. Deriving from FrameworkElement lets these
 * settings be dependency properties that XAML can set or bind.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.UIUtilities.Converters
{
    public class ASLengthToStringConverter : FrameworkElement, IValueConverter
    {
        public static readonly DependencyProperty IncludeUnitProperty =
            DependencyProperty.Register("IncludeUnit", typeof(bool), typeof(ASLengthToStringConverter), new UIPropertyMetadata(true));

        public bool IncludeUnit
        {
            get { return (bool)GetValue(IncludeUnitProperty); }
            set { SetValue(IncludeUnitProperty, value); }
        }

        /// <summary>
        /// Default of 0 decimals, passed straight to ASLength.ToString.
        /// </summary>
        public static readonly DependencyProperty DecimalsProperty =
            DependencyProperty.Register("Decimals", typeof(int), typeof(ASLengthToStringConverter), new UIPropertyMetadata(0));

        public int Decimals
        {
            get { return (int)GetValue(DecimalsProperty); }
            set { SetValue(DecimalsProperty, value); }
        }

        /// <summary>
        /// Default is a single Feet instance created with the metadata, shared by every converter
        /// that does not set its own unit.
        /// </summary>
        public static readonly DependencyProperty DefaultUnitProperty =
            DependencyProperty.Register("DefaultUnit", typeof(ILengthUnit), typeof(ASLengthToStringConverter), new UIPropertyMetadata(new Feet()));

        public ILengthUnit DefaultUnit
        {
            get { return (ILengthUnit)GetValue(DefaultUnitProperty); }
            set { SetValue(DefaultUnitProperty, value); }
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ASLength length = value as ASLength;
            if (length == null)
            {
                // Binding.DoNothing leaves the target unchanged when the value is null or not an
                // ASLength.
                return Binding.DoNothing;
            }

            // A unit in the parameter overrides DefaultUnit for this one binding.
            if (parameter != null && parameter is ILengthUnit)
            {
                return length.ToString((ILengthUnit)parameter, this.Decimals);
            }

            return length.ToString(this.DefaultUnit, this.Decimals);
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Expects the target's value to be a string; surrounding spaces are trimmed before
            // parsing.
            String sValue = (String)value;
            sValue = sValue.Trim();
            Measurement<ILengthUnit> length = null;
            if (!Measurement<ILengthUnit>.TryParse(sValue, out length, false))
            {
                // Unparseable text leaves the source property unchanged instead of writing a
                // default.
                return Binding.DoNothing;
            }

            // The parsed measurement is cast to ASLength so the source gets the type Convert
            // accepts.
            return (ASLength)length;
        }
    }
}
