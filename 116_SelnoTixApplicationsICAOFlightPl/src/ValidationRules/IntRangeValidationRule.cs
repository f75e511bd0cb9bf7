/*
 * Base for integer fields bounded by Min and Max inclusive, where subclasses supply only the three
 * error texts. Validate returns the empty-input message for null or whitespace, the parse message
 * when the text is not an integer, and the range message when it falls outside Min..Max. Each
 * failure comes from the subclass hook that matches its stage.
 */
using System;
using System.Globalization;
using System.Windows.Controls;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public abstract class IntRangeValidationRule : ValidationRule
    {
        public abstract string GetEmptyInputErrorMsg();

        public abstract string GetParseIntErrorMsg();

        public abstract string GetInvalidIntErrorMsg();

        public bool IsErrorMsgWrapped { get; set; }

        public int Min { get; set; }

        public int Max { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Only read after a successful parse, since every path that skips parsing returns
            // first.
            int validInt = -1;

            try
            {
                string content = value as string;

                if (!string.IsNullOrWhiteSpace(content))
                {
                    if(content.Length > 0)
                    {
                        // Uses the current culture and throws on non-numeric text or values beyond
                        // int's range; both land in the catch below.
                        validInt = int.Parse(content);
                    }
                }
                else
                {
                    return new ValidationResult(false, GetEmptyInputErrorMsg());
                }
            }
            catch (Exception e)
            {
                // Parse failures are logged before the parse-error message is returned.
                ASLogManager.Instance.GetLogger(this.GetType()).CriticalError(e.Message, e);
                return new ValidationResult(false, GetParseIntErrorMsg());
            }

            if (validInt < Min || validInt > Max)
            {
                // E.g. Min 1, Max 999 and input "1000" give the subclass text followed by ":
                // 1-999.".
                string invalidMsg = GetInvalidIntErrorMsg() + ": " + Min.ToString() + "-" + Max.ToString() + ".";
                return new ValidationResult(false, invalidMsg);
            }

            return new ValidationResult(true, null);
        }
    }
}
