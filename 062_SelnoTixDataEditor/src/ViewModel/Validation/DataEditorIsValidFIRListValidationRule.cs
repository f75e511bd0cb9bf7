/*
 * Validates a list of FIR identifiers without wildcards. ListHelper.GetValueList splits the value,
 * and every item must be four characters long and equal some airspace identifier in the navigation
 * repository. The loop stops at the first failing item. Exceptions are logged at debug level and
 * returned as an error result with their message.
 */
using System;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidFIRListValidationRule : DataEditorFIRValidationRuleBase
    {

        public static string Key => "isvalidfirlist";


        public DataEditorIsValidFIRListValidationRule(INavigationManager navigationManager) : base(navigationManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfFIRIdentifiers(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidFIRIdentifier);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidFIRListValidationRule))
                    .Debug($@"Error occurred validating FIR value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }

        private bool IsListOfFIRIdentifiers(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            var valueList = ListHelper.GetValueList(value);
            foreach (var valueIdentifier in valueList)
            {
                // acceptWildCards stays false, so an item like 'ED*A' is compared literally and
                // fails unless an airspace has exactly that identifier.
                if (!IsFIRIdentifier(valueIdentifier))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
