/*
 * Fills template lines by overwriting star codes such as *FL with values from a flight
 * specification. The public ReplaceStarCodes passes each line to the private overload, which finds
 * every asterisk token, lets StarCodeMapper turn the tokens into StarCode objects, and applies
 * each known one through ReplaceSingleStarCode. That method writes the formatted value over the
 * tag in place, or returns only the value for multi-line tags.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace SelnoTix.Domain.ASFlight.TemplateHandling
{
    public class StarCodeHandler
    {
        /// <summary>
        /// Matches the escape character U+001B together with the one character that follows it.
        /// </summary>
        public static string SpecialCharPattern => @"\u001B.{1}";

        private static string ReplaceStarCodes(string input, IEFlightSpecification flightSpecification)
        {
            string worker = input;
            // The pattern takes each asterisk together with the letters, digits and underscores
            // right after it, so a lone asterisk also yields the token "*".
            var starCodes = StarCodeMapper.GetStarCodes(Regex.Matches(input, @"\*\w*").OfType<Match>().Select(m => m.Groups[0].Value).ToArray(), flightSpecification);
            // Replacements run in the order the mapper returns them, each one working on the
            // result of the previous one.
            foreach (var starCode in starCodes.Where(x => x.Tag != StarCode.StarCodeTag.Unknown))
            {
                worker = ReplaceSingleStarCode(worker, starCode);
            }
            return worker;
        }

        private static string ReplaceSingleStarCode(string originalString, StarCode starCode)
        {
            if (string.IsNullOrEmpty(originalString) == true) { return string.Empty; }
            if (starCode == null) { return originalString; }
            if (StarCode.GetStarCodeMetaData(starCode.Tag).IsMultiLine) { return ReplaceSingleMultilineStarCode(originalString, starCode); }
            int startIdx = originalString.IndexOf($"*{starCode.Tag}", StringComparison.Ordinal);
            if (startIdx < 0) { return originalString; }
            string firstPart = originalString.Substring(0, startIdx);
            string restPart = originalString.Substring(startIdx);
            string formattedStarCode = starCode.FormattedValue;
            // Example: tag FL with FormattedValue "35" needs 3 characters to cover "*FL", so the
            // value becomes "35 ", and "*FL ABC" turns into "35  ABC".
            int numberOfCharsToReplace = starCode.Tag.ToString().Length + 1;
            if (formattedStarCode.Length < numberOfCharsToReplace)
            {
                formattedStarCode = formattedStarCode.PadRight(numberOfCharsToReplace);
            }
            // Characters after the tag are overwritten, not shifted, so the line keeps its length
            // unless the value runs past the end of the line; in that case the tail becomes the
            // value alone.
            if (restPart.Length < formattedStarCode.Length)
            {
                restPart = formattedStarCode;
            }
            else
            {
                // replace the starcode in the string
                restPart = formattedStarCode + restPart.Substring(formattedStarCode.Length);
            }
            return firstPart + restPart;
        }

        private static string ReplaceSingleMultilineStarCode(string originalString, StarCode starCode)
        {
            if (string.IsNullOrEmpty(originalString) == true) { return string.Empty; }
            if (starCode == null) { return originalString; }
            // For multi-line tags the whole line is dropped and only the value is returned.
            return starCode.FormattedValue;
        }

        public static IEnumerable<string> ReplaceStarCodes(IEnumerable<string> inputLines, IEFlightSpecification flightSpecification)
        {
            var result = new List<string>();
            var specialCharacters = new Dictionary<int, MatchCollection>();
            // Null or empty input gives an empty list, never null.
            if (inputLines == null || inputLines.Any() == false) { return result; }
            var inputList = inputLines.ToList();
            for (int i = 0; i < inputList.Count(); i++)
            {
                var line = inputList[i];
                specialCharacters.Add(i, Regex.Matches(line, SpecialCharPattern));
                result.Add(ReplaceStarCodes(line, flightSpecification));
            }
            return result;
        }
    }
}
