using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.ASStringUtility
{
    /// <summary>The string helpers that the oceanic track parsers use.</summary>
    public static class StringExtensionMethods
    {
        /// <summary>Runs of white space become one space; the ends are trimmed.</summary>
        public static string RemoveExcessSpaces(this string text)
        {
            return text == null ? null : Regex.Replace(text, @"\s+", " ").Trim();
        }

        /// <summary>Consecutive pieces of at most the given length; the last may be shorter.</summary>
        public static IEnumerable<string> SplitOnLength(this string text, int length)
        {
            for (int i = 0; text != null && i < text.Length; i += length)
                yield return text.Substring(i, System.Math.Min(length, text.Length - i));
        }

        /// <summary>The text with the given number of characters from start on replaced by the replacement (the upload documents' types).</summary>
        public static string Stuff(this string text, int start, int length, string replacement)
        {
            return text.Remove(start, length).Insert(start, replacement);
        }
    }
}
