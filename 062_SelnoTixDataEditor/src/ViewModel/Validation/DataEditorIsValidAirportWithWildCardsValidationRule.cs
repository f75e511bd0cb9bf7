/*
 * Validates one airport code that may contain wildcards by calling
 * IsAirportIdentifierOrWildCardMatch directly. '*' matches one character in a three- or
 * four-character code, and a leading or trailing '#' matches any run. A value with no wildcard
 * gets the plain IATA or ICAO lookup. Exceptions are logged at debug level and turned into an
 * error result carrying the message.
 */
using System;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAirportWithWildCardsValidationRule : DataEditorAirportValidationRuleBase
    {

        public static string Key => "isvalidairportwithwildcards";


        public DataEditorIsValidAirportWithWildCardsValidationRule(IAirportManager airportManager) : base(airportManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsAirportIdentifierOrWildCardMatch(value) 
                    ? CreateSuccessfulValidationResult() 
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAirportIdentifierWithWildCards);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAirportWithWildCardsValidationRule))
                    .Debug($@"Error occurred validating airport value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }
    }
}
