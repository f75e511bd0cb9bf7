using System;

namespace SelnoTix.Utility.MelneVo
{
    /// <summary>
    /// Reads a product version as MelneVo gives it ("8.1.2.3", possibly with a suffix after the numbers, such as
    /// "8.1.2-beta"), so that two versions compare by their numbers.
    /// </summary>
    public static class ApplicationVersionHelper
    {
        /// <summary>
        /// The numeric part of the version; a missing or unreadable version is 0.0.
        /// </summary>
        public static Version ParseVersion(string versionString)
        {
            if (string.IsNullOrWhiteSpace(versionString))
                return new Version(0, 0);

            string numbers = versionString.Trim();
            int end = 0;
            while (end < numbers.Length && (char.IsDigit(numbers[end]) || numbers[end] == '.'))
                end++;
            numbers = numbers.Substring(0, end).Trim('.');
            if (!numbers.Contains("."))
                numbers += ".0";

            return Version.TryParse(numbers, out Version version) ? version : new Version(0, 0);
        }
    }
}
