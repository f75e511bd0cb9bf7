/*
 * Accepts any non-empty value that the IsNumeric string extension approves. Null and empty text
 * are rejected first, so IsNumeric never sees them, and both failures carry the same not-numeric
 * message.
 */
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsNumericValidationRule : DataEditorValidationRule
    {
        public static string Key => "isnumeric";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotNumeric);
            }

            if (!value.IsNumeric())
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotNumeric);
            }

            return CreateSuccessfulValidationResult();
        }
    }
}
