/*
 * Accepts a value only when IsNumeric approves it and PPSNumbers.ParsePPSDouble yields a number
 * strictly above zero. '0' and negative numbers fail with the same not-numeric message as empty
 * input.
 */
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsNumericLargerThanZeroValidationRule : DataEditorValidationRule
    {
        public static string Key => "isnumericlargerthanzero";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotNumeric);
            }

            // The || short-circuits, so the parse runs only for text that IsNumeric accepts.
            if (!value.IsNumeric() || !(PPSNumbers.ParsePPSDouble(value, 0d) > 0))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotNumeric);
            }

            return CreateSuccessfulValidationResult();
        }
    }
}
