/*
 * Validates one airport code through the airport manager in the base class, with no wildcard
 * handling. Three characters must be a known IATA code and four a known ICAO code. A thrown
 * exception is logged at debug level with the value and returned as an error result with its
 * message.
 */
using System;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAirportValidationRule : DataEditorAirportValidationRuleBase
    {

        public static string Key => "isvalidairport";


        public DataEditorIsValidAirportValidationRule(IAirportManager airportManager) : base(airportManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsAirportIdentifier(value)
                ? CreateSuccessfulValidationResult()
                : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAirportIdentifier);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAirportValidationRule)).Debug($@"Error occurred validating airport value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }
    }
}
