/*
 * Validates a list of airport codes without wildcards. ListHelper.GetValueList splits the text,
 * and every item must be a known three-letter IATA or four-letter ICAO code according to the base
 * class. The first failing item ends the check. Exceptions from splitting or lookups are logged at
 * debug level and reported as an error result with the exception message.
 */
using System;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidAirportListValidationRule : DataEditorAirportValidationRuleBase
    {

        public static string Key => "isvalidairportlist";


        public DataEditorIsValidAirportListValidationRule(IAirportManager airportManager) :base(airportManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfAirportIdentifiers(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidAirportIdentifier);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidAirportListValidationRule)).Debug($@"Error occurred validating airport value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }


        private bool IsListOfAirportIdentifiers(string value)
        {
            if(string.IsNullOrEmpty(value))
            {
                return false;
            }

            var valueList = ListHelper.GetValueList(value);
            foreach (var valueIdentifier in valueList)
            {
                // acceptWildCards is left false, so a '*' or '#' in an item is looked up
                // literally.
                if(!IsAirportIdentifier(valueIdentifier))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
