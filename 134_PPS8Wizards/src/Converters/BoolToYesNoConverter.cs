/*
 * Turns a bool into "Yes" or "No" for display and turns the text back into a bool when a bound
 * value is edited.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace PPS8Wizards.Converters
{
    public class BoolToYesNoConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is Boolean)
            {
                if ((Boolean)value == false)
                {
                    return "No";
                }
                else
                {
                    return "Yes";
                }
            }
            // Anything that is not a bool, including null, shows as an empty string rather than
            // "No".
            return String.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is String)
            {
                // The comparison ignores case, so "yes" or "YES" give true; "No", any other text
                // and non-string values all give false.
                return (value as String).Equals("Yes", StringComparison.InvariantCultureIgnoreCase);
            }

            return false;
        }
    }
}
