/*
 * Checks a level entry: text equal to ExceptString passes at once, otherwise it must parse to an
 * integer within MinLevel..MaxLevel inclusive. IsErrorMsgWrapped picks between the wrapped and
 * single-line forms of the parse and range messages. Null or whitespace input fails with the
 * general empty-input message, which has no wrapped form. Parse failures are logged before
 * returning.
 */
using System;
using System.Globalization;
using System.Windows.Controls;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public class LevelValidationRule : ValidationRule
    {
        public string ExceptString { get; set; }
        
        public bool IsErrorMsgWrapped { get; set; }

        public int MinLevel { get; set; }

        public int MaxLevel { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string content = value as string;

            int validLevel = -1;

            // Both messages are chosen up front so each failure path below returns the matching
            // layout.
            string parseIntMsg = IsErrorMsgWrapped ?
                ErrorStrings.ERROR_PARSE_LEVEL_STRING_WRAPPED : ErrorStrings.ERROR_PARSE_LEVEL_STRING;

            string invalidLevelMsg = IsErrorMsgWrapped ?
                ErrorStrings.ERROR_INVALID_LEVEL_STRING_WRAPPED : ErrorStrings.ERROR_INVALID_LEVEL_STRING;

            // Whitespace is tested before the exception match, so a whitespace-only ExceptString
            // can never be accepted.
            if(!string.IsNullOrWhiteSpace(content))
            {
                // Skip parsing level if string is same as exception
                if (content != ExceptString)
                {
                    try
                    {
                        // Current-culture parse; overflow and bad text both throw and are handled
                        // by the catch.
                        validLevel = int.Parse(content);
                    }
                    catch (Exception e)
                    {
                        ASLogManager.Instance.GetLogger(this.GetType()).CriticalError(e.Message, e);
                        return new ValidationResult(false, parseIntMsg);
                    }
                }
                else
                {
                    // The exception string skips the range check entirely.
                    return new ValidationResult(true, null);
                }
            }
            else
            {
                return new ValidationResult(false, ErrorStrings.ERROR_EMPTY_INPUT_STRING);
            }

            // E.g. MinLevel 10, MaxLevel 450 and input "500" give the chosen range message
            // followed by ": 10-450.".
            if (validLevel < MinLevel || validLevel > MaxLevel)
            {
                string invalidMsg = invalidLevelMsg + ": " + MinLevel.ToString() + "-" + MaxLevel.ToString() + ".";
                return new ValidationResult(false, invalidMsg);
            }

            return new ValidationResult(true, null);
        }
    }
}
