using System.Globalization;

namespace SelnoTix.Utility.ASStringUtility
{
    public static class StringParseExtensions
    {
        /// <summary>
        /// Reads a number written with a decimal point (invariant culture); null, empty or unparseable text gives defaultValue.
        /// </summary>
        public static double ParseToDouble(this string value, double defaultValue = 0d)
        {
            return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out var result) ? result : defaultValue;
        }
    }
}
