
/*
 * Validates a cell as a 24-hour time of day, either as four digits such as 0930 or as five
 * characters with a separator such as 09:30. Validate turns away null or empty text, then
 * IsValidTime picks the form by length. Both forms end in the same hour and minute range checks.
 * The separator counts if it matches either the current culture's or the invariant culture's time
 * separator.
 */
namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidTimeValidationRule : DataEditorValidationRule
    {
        public static string Key => "isvalidtime";

        public override DataEditorItems.DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidTime);
            }

            if (!IsValidTime(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidTime);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsValidTime(string value)
        {
            // Only lengths 4 and 5 can pass, so a single-digit hour such as 9:30 is rejected.
            if (value.Length < 4 || value.Length > 5)
            {
                return false;
            }

            if (value.Length == 4)
            {
                return IsValidTimeWithoutSeparator(value);
            }

            return IsValidTimeWithSeparator(value);
        }

        private bool IsValidTimeWithSeparator(string value)
        {
            if (value.Length != 5)
            {
                return false;
            }

            // For 23:59 this gives 23, the separator and 59; the separator is checked first, so a
            // wrong character fails before any parsing.
            string hoursText = value.Substring(0, 2);
            string separator = value.Substring(2, 1);
            string minuteText = value.Substring(3, 2);

            return IsSeparatorValid(separator)
                   && IsHoursValid(hoursText)
                   && IsMinutesValid(minuteText);
        }

        private bool IsValidTimeWithoutSeparator(string value)
        {
            if (value.Length != 4)
            {
                return false;
            }

            string hoursText = value.Substring(0, 2);
            string minuteText = value.Substring(2, 2);

            return IsHoursValid(hoursText)
                   && IsMinutesValid(minuteText);
        }

        private bool IsMinutesValid(string minutes)
        {
            if (string.IsNullOrEmpty(minutes))
            {
                return false;
            }

            if (!Utility.ASStringUtility.StringExtensions.IsNumeric(minutes))
            {
                return false;
            }

            if (!int.TryParse(minutes, out int minutesValue))
            {
                return false;
            }

            // Minutes 00 to 59 pass; 60 fails.
            return minutesValue >= 0 && minutesValue < 60;
        }

        private bool IsHoursValid(string hours)
        {
            if (string.IsNullOrEmpty(hours))
            {
                return false;
            }

            if (!Utility.ASStringUtility.StringExtensions.IsNumeric(hours))
            {
                return false;
            }

            if (!int.TryParse(hours, out int hoursValue))
            {
                return false;
            }

            // Hours 00 to 23 pass, so 2400 is rejected while 2359 is accepted.
            return hoursValue >= 0 && hoursValue < 24;
        }

        private bool IsSeparatorValid(string separator)
        {
            return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator == separator
                   || System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.TimeSeparator == separator;
        }
    }
}
