/*
 * Validates one email address against the base class pattern. Null or empty input is caught first,
 * because Regex.IsMatch throws on a null input. Both failures give the same email error.
 */
using SelnoTix.DataEditor.ViewModel.DataEditorItems;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidEmailValidationRule : DataEditorEmailValidationRuleBase
    {
        public static string Key => "isvalidemail";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidEmail);
            }

            if (!IsValidEmailAddress(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidEmail);
            }
            return CreateSuccessfulValidationResult();
        }
    }
}
