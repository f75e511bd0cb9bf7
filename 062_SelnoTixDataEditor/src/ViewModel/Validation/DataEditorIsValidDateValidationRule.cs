/*
 * Accepts a date only in the exact eight-digit form of year, month and day with no separators,
 * parsed with the invariant culture. A month of 13, or a day past the end of its month, fails.
 */
using System;
using System.Globalization;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidDateValidationRule : DataEditorValidationRule
    {

        public static string Key => "isvaliddate";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotNumeric);
            }

            if (!IsValidDate(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidDate);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsValidDate(string value)
        {
            DateTime dateValue;
            // DateTimeStyles.None permits no surrounding white space, so padded input is rejected.
            return DateTime.TryParseExact(value, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dateValue);
        }
    }
}
