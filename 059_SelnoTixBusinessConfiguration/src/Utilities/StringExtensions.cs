using System.Globalization;

namespace SelnoTix.Utility.ASStringUtility
{
    public static class StringExtensions
    {
        /// <summary>
        /// True for a number written with a decimal point (invariant culture); null or empty text is not numeric.
        /// </summary>
        public static bool IsNumeric(this string value)
        {
            return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out _);
        }

        /// <summary>
        /// Each word with a capital first letter and the rest in lower case ("FUEL TYPE" gives "Fuel Type").
        /// </summary>
        public static string ToTitleCase(this string value)
        {
            return value == null ? null : CultureInfo.InvariantCulture.TextInfo.ToTitleCase(value.ToLowerInvariant());
        }
    }
}
