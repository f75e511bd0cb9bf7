/*
 * Accepts a field that either equals one exact exception string or parses to an integer within
 * Min..Max inclusive. Null, empty or whitespace input always fails, even if ExceptString itself is
 * blank. Every failure returns the same message.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public class ConditionalIntValidationRule : ValidationRule
    {
        public string ExceptString { get; set; }

        public int Min { get; set; }

        public int Max { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string content = value as string;

            // Built before any checks, e.g. ExceptString "X", Min 10, Max 20 gives "This value
            // must either be X or between 10-20.".
            string invalidMsg = string.Format("This value must either be {0} or between {1}-{2}.",
                ExceptString, Min, Max);

            if (!string.IsNullOrWhiteSpace(content))
            {
                int intVal;

                // The exception match is exact and case-sensitive; NumberStyles.Any with the
                // invariant culture also admits forms such as "1,000" as 1000.
                if (content.Equals(ExceptString) ||
                    (int.TryParse(content, System.Globalization.NumberStyles.Any,
                    System.Globalization.CultureInfo.InvariantCulture, out intVal) &&
                    intVal >= Min && intVal <= Max))
                {
                    return new ValidationResult(true, null);
                }
            }

            return new ValidationResult(false, invalidMsg);
        }
    }
}
