/*
 * Validates that a value is one of the accepted boolean spellings, ignoring case. Null or empty
 * input gets the same error as an unknown word.
 */
using SelnoTix.DataEditor.ViewModel.DataEditorItems;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsBoolValidationRule : DataEditorValidationRule
    {
        public static string Key => "isbool";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidBool);
            }

            if (!IsBoolean(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidBool);
            }

            return CreateSuccessfulValidationResult();
        }

        /// <summary>
        /// Both the true set (true, yes, y, 1) and the false set (false, no, n, 0) return true
        /// here, because only whether the text is a recognised boolean matters. 'YES' is lowered to
        /// 'yes' and accepted, while 'on' is rejected.
        /// </summary>
        private bool IsBoolean(string value)
        {
            if (value.ToLowerInvariant() == "true" || 
                value.ToLowerInvariant() == "yes" || 
                value.ToLowerInvariant() == "y" ||
                value.ToLowerInvariant() == "1")
            {
                return true;
            }

            if(value.ToLowerInvariant() == "false" ||
               value.ToLowerInvariant() == "no" ||
               value.ToLowerInvariant() == "n" ||
               value.ToLowerInvariant() == "0")
            {
                return true;
            }

            return false;
        }
    }
}
