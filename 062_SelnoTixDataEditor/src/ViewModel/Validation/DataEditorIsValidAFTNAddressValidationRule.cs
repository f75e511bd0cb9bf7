/*
 * Validates a single AFTN address with the base class rule: eight characters, or NOFILE. Null or
 * empty input is rejected by that rule rather than here. Exceptions are logged with the value at
 * debug level and returned as an error result holding the exception message, so the caller gets a
 * result instead of a throw.
 */
using System;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAFTNAddressValidationRule : DataEditorAFTNAddressValidationRuleBase
    {

        public static string Key => "isvalidaftnaddress";


        public DataEditorIsValidAFTNAddressValidationRule()
        {

        }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsAFTNAddressIdentifier(value)
                ? CreateSuccessfulValidationResult()
                : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAFTNAddress);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAFTNAddressValidationRule))
                    .Debug($@"Error occurred validating AFTNAddress value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }
    }
}
