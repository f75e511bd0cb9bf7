/*
 * Validates a list of airport codes in which each item may use wildcards: '*' for one character,
 * and a leading or trailing '#' for any run. Items come from ListHelper.GetValueList, and each
 * must pass IsAirportIdentifierOrWildCardMatch, so plain items are still looked up exactly. The
 * check stops at the first failing item. Exceptions are logged at debug level and returned as an
 * error result carrying their message.
 */
using System;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAirportListWithWildCardsValidationRule : DataEditorAirportValidationRuleBase
    {
        public static string Key => "isvalidairportlistwithwildcards";


        public DataEditorIsValidAirportListWithWildCardsValidationRule(IAirportManager airportManager) : base(airportManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfAirportIdentifiersWithWildCards(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAirportIdentifierWithWildCards);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAirportListWithWildCardsValidationRule))
                    .Debug($@"Error occurred validating airport value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }

        private bool IsListOfAirportIdentifiersWithWildCards(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            var valueList = ListHelper.GetValueList(value);
            foreach (var valueIdentifier in valueList)
            {
                // An item such as 'EG#' passes when any airport's Identifier or IATA code starts
                // with 'EG'.
                if (!IsAirportIdentifierOrWildCardMatch(valueIdentifier))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
