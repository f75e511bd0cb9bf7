/*
 * Binding validation rule that accepts only a time span longer than zero. IsErrorMsgWrapped
 * chooses between the wrapped and unwrapped error text.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class TimeValidationRule : ValidationRule
    {
        public bool AllowEmptyContent { get; set; }

        public bool IsErrorMsgWrapped { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null)
            {
                return new ValidationResult(false, IsErrorMsgWrapped ? ErrorStrings.ERROR_INVALID_TIME_STRING_WRAPPED : ErrorStrings.ERROR_INVALID_TIME_STRING);
            }
            // The value must be a TimeSpan; any other type makes the cast throw.
            var timeInput = (TimeSpan)value;
            // Zero and negative spans fail, so an entry of 00:00 is rejected.
            if (!(timeInput.TotalSeconds > 0))
            {
                return new ValidationResult(false, IsErrorMsgWrapped ? ErrorStrings.ERROR_INVALID_TIME_STRING_WRAPPED : ErrorStrings.ERROR_INVALID_TIME_STRING);
            }
            return new ValidationResult(true, null);
        }
    }
}
