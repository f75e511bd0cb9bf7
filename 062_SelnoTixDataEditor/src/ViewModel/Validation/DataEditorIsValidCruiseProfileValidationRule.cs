/*
 * Accepts a cruise profile written as a plain number, as 'CI' followed by a number, or as 'M'
 * followed by a number, for example '300', 'CI50' or 'M78'. Empty input and anything else get the
 * same error.
 */
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidCruiseProfileValidationRule : DataEditorValidationRule
    {
        public static string Key => "isvalidcruiseprofile";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidCruiseProfile);
            }

            if (!IsValidCruiseProfile(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidCruiseProfile);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsValidCruiseProfile(string value)
        {
            if (value.IsNumeric())
            {
                return true;
            }

            // A value starting with 'CI' is judged only on its tail and never falls through to the
            // 'M' test.
            if (value.StartsWith("CI"))
            {
                return value.Substring(2).IsNumeric();
            }

            return value.StartsWith("M") && value.Substring(1).IsNumeric();
        }
    }
}
