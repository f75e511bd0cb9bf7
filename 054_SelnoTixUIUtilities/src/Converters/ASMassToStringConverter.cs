/*
 * A WPF value converter between ASMass values and text. It derives from FrameworkElement so its
 * options are dependency properties that XAML can set or bind. Convert picks the unit from the
 * converter parameter, or otherwise from DefaultUnit, and rounds to Decimals. ConvertBack trims
 * the text and parses it as a mass measurement, with IsMassDifference passed to the parser.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.UIUtilities.Converters
{
    public class ASMassToStringConverter : FrameworkElement, IValueConverter
    {
        public static readonly DependencyProperty IncludeUnitProperty = DependencyProperty.Register(
            "IncludeUnit", typeof (bool), typeof (ASMassToStringConverter),
            new UIPropertyMetadata(true));

        public bool IncludeUnit
        {
            get { return (bool) GetValue(IncludeUnitProperty); }
            set { SetValue(IncludeUnitProperty, value); }
        }

        public static readonly DependencyProperty DecimalsProperty =
            DependencyProperty.Register("Decimals", typeof (int),
                typeof (ASMassToStringConverter), new UIPropertyMetadata(0));

        public int Decimals
        {
            get { return (int) GetValue(DecimalsProperty); }
            set { SetValue(DecimalsProperty, value); }
        }

        public static readonly DependencyProperty DefaultUnitProperty =
            DependencyProperty.Register("DefaultUnit", typeof(IMassUnit),
                typeof(ASMassToStringConverter), new UIPropertyMetadata(new Pound()));

        public IMassUnit DefaultUnit
        {
            get { return (IMassUnit)GetValue(DefaultUnitProperty); }
            set { SetValue(DefaultUnitProperty, value); }
        }

        public static readonly DependencyProperty IsMassDifferenceProperty =
            DependencyProperty.Register("IsMassDifference", typeof (bool),
                typeof (ASMassToStringConverter), new UIPropertyMetadata(false));

        public bool IsMassDifference
        {
            get { return (bool) GetValue(IsMassDifferenceProperty); }
            set { SetValue(IsMassDifferenceProperty, value); }
        }

        public object Convert(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture)
        {
            // A null value returns Binding.DoNothing, so the target keeps its current value.
            ASMass mass = (ASMass)value;
            if (mass == null)
                return Binding.DoNothing;

            // A unit passed as the parameter wins over DefaultUnit and is always written with its
            // unit, whatever IncludeUnit says.
            if (parameter != null && parameter is IMassUnit)
            {
                return mass.ToString((IMassUnit) parameter, Decimals);
            }
            if (IncludeUnit)
                return mass.ToString(DefaultUnit, Decimals);

            // Without the unit, the value goes through In rather than ToString, still in
            // DefaultUnit with Decimals decimals.
            return mass.In(DefaultUnit, Decimals);
        }

        public object ConvertBack(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture)
        {
            string strValue = (string)value;
            strValue = strValue.Trim();

            Measurement<IMassUnit> mass;
            // Text that does not parse returns Binding.DoNothing, so the bound source keeps its
            // old mass.
            if (!Measurement<IMassUnit>.TryParse(strValue, out mass, IsMassDifference))
                return Binding.DoNothing;

            return (ASMass) mass;
        }
    }
}
