/*
 * Turns a signed int wind component into text and back. Negative values show as "H" plus the
 * magnitude, positive values as "T" plus the value, and zero as "0". Parsing reverses this, and
 * any text it cannot read becomes 0.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace SelnoTix.UIUtilities.Converters
{
    public class ASIntToHeadTailWindConverter : IValueConverter
    {
        /// <summary>
        /// Converts an int value to a string
        /// 0 ==> 0
        /// -3 ==> H3
        /// 2 ==> T2
        /// </summary>
        /// <param name="value"></param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // "0" is the result for null, for zero, and for any value that is not an Int32.
            string newValue = "0";
            if (value == null)
                return newValue;

            if (value is Int32)
            {
                if ((int)value < 0)
                {
                    // The sign is carried by the letter, so the digits are the absolute value: -3
                    // becomes "H3".
                    newValue = "H" + Math.Abs((int)value).ToString();
                }
                else if ((int)value > 0)
                {
                    newValue = "T" + ((int)value).ToString();
                }
            }

            return newValue;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            //H3 ==> -3
            //T2 ==> 2
            //3 ==> 3
            //-5 ==> -5
            //asdfasdf ==> 0

            int retVal = 0;
            bool headwind = false;
            if (value == null)
                return 0;

            if (value is String)
            {
                string newValue;
                // The prefix check ignores case, so "h3" and "H3" both give -3.
                if (value.ToString().ToUpper().StartsWith("H") || value.ToString().ToUpper().StartsWith("T"))
                {
                    if (value.ToString().ToUpper().StartsWith("H"))
                        headwind = true;

                    // Only the first character is dropped; "T2" leaves "2".
                    newValue = value.ToString().Substring(1); //remove H or T
                }
                else
                {
                    newValue = value.ToString();
                }

                // Text that was only the letter, such as "H", leaves nothing to parse and gives 0.
                if (String.IsNullOrEmpty(newValue))
                    return 0;

                // When TryParse fails, retVal is 0, so "asdfasdf" gives 0. Text without a prefix
                // keeps its own sign: "-5" gives -5.
                Int32.TryParse(newValue, out retVal);

                // The sign is flipped after parsing, so "H-3" parses -3 and returns 3.
                if (headwind)
                    retVal = -retVal;

                return retVal;
            }
            else if (value is Int32)
            {
                // An int coming back is returned as it is.
                return (Int32)value;
            }

            return retVal;
        }
    }
}
