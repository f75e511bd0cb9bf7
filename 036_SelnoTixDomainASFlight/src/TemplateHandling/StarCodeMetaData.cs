/*
 * Defines an attribute carrying a field length, a right-align flag and a multi-line flag, plus a
 * helper that cuts a string to at most a given number of characters.
 */
using System;

namespace SelnoTix.Domain.ASFlight.TemplateHandling
{
    public class StarCodeMetaData : Attribute
    {
        public StarCodeMetaData(int length, bool rightAlign, bool isMultiLine) { 
            Length = length;
            RightAlign = rightAlign;
            IsMultiLine = isMultiLine;
        }
        public int Length { get; }
        public bool RightAlign { get; }
        public bool IsMultiLine { get; }

    }
    public class StarCodeStringHandler
    {
        /// <summary>
        /// Null or empty input gives an empty string, and strings no longer than the limit come
        /// back whole. For example, "ABCDEF" with 3 gives "ABC".
        /// </summary>
        public static string GetFirstCharacters(string source, int numberOfCharacters)
        {
            if (string.IsNullOrEmpty(source))
            {
                return string.Empty;
            }

            if (source.Length < numberOfCharacters)
            {
                return source;
            }
            return source.Substring(0, numberOfCharacters);
        }
    }
}
