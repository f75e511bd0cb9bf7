/*
 * Validates one FIR identifier that may contain wildcards, through IsFIRIdentifierOrWildCardMatch.
 * With '*', the value must be four characters long and match an airspace identifier, with '*'
 * standing for any one character. Otherwise, a leading or trailing '#' turns it into a suffix or
 * prefix search. Exceptions are logged at debug level and returned as an error result with their
 * message.
 */
using System;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidFIRWithWildCardsValidationRule : DataEditorFIRValidationRuleBase
    {

        public static string Key => "isvalidfirwithwildcards";


        public DataEditorIsValidFIRWithWildCardsValidationRule(INavigationManager navigationManager) : base(navigationManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsFIRIdentifierOrWildCardMatch(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidFIRIdentifierWithWildCards);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidFIRWithWildCardsValidationRule))
                    .Debug($@"Error occurred validating FIR value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }
    }
}
