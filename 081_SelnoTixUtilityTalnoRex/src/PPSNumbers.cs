/*
 * Reads decimal numbers written with either a comma or a period as the decimal mark by rewriting
 * both to the current culture's separator before parsing.
 */
using System;
using System.Globalization;

namespace SelnoTix.Utility.TalnoRex
{
    public static class PPSNumbers
    {
        public static bool TryParsePPSDouble(string inputString, out double returnValue)
        {
            // NaN serves as the failure value, so a false result means parsing failed.
            returnValue = ParsePPSDouble(inputString, double.NaN);

            return !double.IsNaN(returnValue);
        }

        public static double ParsePPSDouble(this string inputString, double returnValueOnFailure = 0)
        {
            // Thousands separators are not kept, so "1,234.5" ends up with two decimal marks and
            // fails to parse.
            string sanitizedString = inputString.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            sanitizedString = sanitizedString.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);

            double returnValue = returnValueOnFailure;
            if (!double.TryParse(sanitizedString, out returnValue))
            {
                return returnValueOnFailure;
            }

            return returnValue;
        }
    }
}
