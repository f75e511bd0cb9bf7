/*
 * Accepts a cell only if it names the weight unit kg or lbs, in any letter case; null or empty
 * text fails with the same message as any other wrong text.
 */
using System;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidWeightUnitValidationRule : DataEditorValidationRule
    {
        public static string Key => "isvalidweightunit";

        public override DataEditorItems.DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidWeightUnit);
            }

            if (!IsValidWdightUnit(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidWeightUnit);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsValidWdightUnit(string value)
        {
            // Lower-casing with the invariant culture lets KG and Lbs match, while lb or kgs still
            // fail.
            string lowValue = value.ToLowerInvariant();
            return lowValue == "kg" || lowValue == "lbs";
        }
    }
}
