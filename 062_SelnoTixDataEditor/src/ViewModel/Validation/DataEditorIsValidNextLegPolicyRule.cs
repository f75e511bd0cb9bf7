/*
 * Accepts an empty next-leg policy as valid. Otherwise the value must be exactly one of the member
 * names of NextLegFuelPolicySettings.
 */
using System.Collections.Generic;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidNextLegPolicyRule : DataEditorValidationRule
    {
        public static string Key => "isvalidnextlegpolicy";

        public override DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateSuccessfulValidationResult();
            }
            if (!IsValidNextLegSetting(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidNextLegPolicy);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsValidNextLegSetting(string value)
        {
            // Enum.GetNames lists member names only, so the comparison is case-sensitive and a
            // numeric string is rejected.
            var listOfValidValues = new List<string>(System.Enum.GetNames(typeof(NextLegFuelPolicySettings)));
            return listOfValidValues.Contains(value);
        }
    }
}
