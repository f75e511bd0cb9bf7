/*
 * Validates a list of AFTN addresses. ListHelper.GetValueList splits the text into items, and each
 * item must pass the base class's eight-character-or-NOFILE check. NOFILE is allowed only as the
 * sole item. Any exception is logged at debug level and turned into an error result carrying its
 * message.
 */
using System;
using System.Linq;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAFTNAddressListValidationRule : DataEditorAFTNAddressValidationRuleBase
    {

        public static string Key => "isvalidaftnaddresslist";


        public DataEditorIsValidAFTNAddressListValidationRule() 
        {
            
        }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfAFTNAdressIdentifiers(value)
                ? CreateSuccessfulValidationResult()
                : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAFTNAddress);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAFTNAddressListValidationRule))
                    .Debug($@"Error occurred validating AFTNAddress value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }

        private bool IsListOfAFTNAdressIdentifiers(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            var valueList = ListHelper.GetValueList(value);
            foreach (var valueIdentifier in valueList)
            {
                if(!IsAFTNAddressIdentifier(valueIdentifier))
                {
                    return false;
                }
                // Contains runs on the upper-cased item, so an eight-character item holding NOFILE
                // inside it is also refused in a list of two or more. 'NOFILE' alone passes, but
                // 'NOFILE' together with one other address fails.
                if(valueIdentifier.ToUpper().Contains("NOFILE") && valueList.Count() > 1)
                {
                    return false;
                }
            }
            return true;
        }
    }
}
