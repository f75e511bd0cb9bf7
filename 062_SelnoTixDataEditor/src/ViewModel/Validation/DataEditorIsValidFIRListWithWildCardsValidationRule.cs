/*
 * Validates a list of FIR identifiers that may contain wildcards. Each item from
 * ListHelper.GetValueList must pass IsFIRIdentifierOrWildCardMatch, where '*' stands for one
 * character of a four-character value and a leading or trailing '#' stands for any run. The first
 * failing item ends the check. Exceptions are logged at debug level and returned as an error
 * result carrying their message.
 */
using System;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidFIRListWithWildCardsValidationRule : DataEditorFIRValidationRuleBase
    {
        private const string FIRListCommaSeparator = ",";

        private const string FIRListSpaceSeparator = " ";

        public static string Key => "isvalidfirlistwithwildcards";


        public DataEditorIsValidFIRListWithWildCardsValidationRule(INavigationManager navigationManager) : base(navigationManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfFIRIdentifiersWithWildCards(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidFIRIdentifierWithWildCards);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidFIRListWithWildCardsValidationRule))
                    .Debug($@"Error occurred validating FIR value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }

        private bool IsListOfFIRIdentifiersWithWildCards(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            var valueList = ListHelper.GetValueList(value);
            foreach (var valueIdentifier in valueList)
            {
                // An item such as 'ED#' passes when any airspace identifier starts with 'ED';
                // '#AA' needs one that ends in 'AA'.
                if (!IsFIRIdentifierOrWildCardMatch(valueIdentifier))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
