/*
 * Accepts a four-digit 24-hour time such as "0930" or "2359". It can optionally accept blank
 * input, and IsErrorMsgWrapped chooses the message layout.
 */
using System;
using System.Globalization;
using System.Windows.Controls;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public class TimeValidationRule : ValidationRule
    {
        public bool AllowEmptyContent { get; set; }

        public bool IsErrorMsgWrapped { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string content = value as string;

            // Exactly two hour and two minute digits: "930" and "2400" both fail.
            string timeFormat = "HHmm";

            try
            {
                // Null input also throws here, so null, empty and malformed text all reach the
                // catch.
                DateTime.ParseExact(content, timeFormat, CultureInfo.InvariantCulture);
            }
            catch (Exception e)
            {
                // Logging happens before the empty check, so blank input is logged even when it is
                // accepted.
                ASLogManager.Instance.GetLogger(this.GetType()).CriticalError(e.Message, e);
                // Failure stands unless blank input is explicitly allowed and the content is
                // indeed null or whitespace.
                if (!AllowEmptyContent || !string.IsNullOrWhiteSpace(content))
                {
                    return new ValidationResult(false, IsErrorMsgWrapped ?
                        ErrorStrings.ERROR_INVALID_TIME_STRING_WRAPPED : ErrorStrings.ERROR_INVALID_TIME_STRING);
                }
            }

            return new ValidationResult(true, null);
        }
    }
}
