/*
 * Turns a flight log into a validation record, and a validation-service reply into a result
 * object. CreateNMValidationObject serializes the input to indented JSON and pairs the text, its
 * hash and the current time with the input. ConvertResponseToOutput reports success directly for a
 * valid reply. Otherwise it filters the IFPS errors, keeps the input errors and turns both into
 * one message through GetValidationErrorsAsString.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling
{
    internal class NMValidationDataHelper
    {
        internal INMValidation CreateNMValidationObject(EDTOFlightLog input)
        {
            var inputString = JsonConvert.SerializeObject(input, Formatting.Indented);
            // string.GetHashCode gives equal values for equal JSON text within one process, so
            // identical inputs hash alike, but different texts can still share a hash.
            var inputHash = inputString.GetHashCode();

            return new NMValidation(DateTime.Now, inputString, inputHash, input);
        }

        internal SelnoTix.Domain.ASFlight.Entity.FlightValidation.EFlightValidationResult ConvertResponseToOutput(clsFlightPlanValidationReply response)
        {
            if (response.IsValid)
            {
                return new SelnoTix.Domain.ASFlight.Entity.FlightValidation.EFlightValidationResult()
                {
                    IsNMValid = true,
                    NMValidationError = "FPL validation succeeded"
                };
            }
            
        
            var output = new SelnoTix.Domain.ASFlight.Entity.FlightValidation.EFlightValidationResult()
            {
                NMValidationErrors = new List<IFPSError>()
            };

            // Every error is cast to ASNMError, so any other IFPSError type throws
            // InvalidCastException. A "(R)ROUTE152" code, compared without case, marks the flight
            // valid, yet that error is still added to the list.
            if (response.IfpsErrors != null && response.IfpsErrors.Length > 0)
            {
                foreach (var error in response.IfpsErrors)
                {
                    if(((ASNMError)error).Code.ToUpperInvariant() == "(R)ROUTE152")
                    {
                        output.IsNMValid = true;
                    }

                    // These Contains checks are case-sensitive. Errors that match are logged as
                    // critical and left out of NMValidationErrors.
                    if (((ASNMError)error).Code.Contains("ASNMServiceErrorException") ||
                        ((ASNMError)error).Code.Contains("ASNMServiceErrorStack"))
                    {
                        ASLogManager.Instance.GetLogger(GetType())
                            .CriticalError(
                                $"NM Flight validation: {((ASNMError) error)?.Description} code:{((ASNMError) error).Code}");
                        continue;
                    }

                    output.NMValidationErrors.Add(error);
                }
            }

            // A null InputValidationErrors array becomes an empty list.
            output.NMInputErrors = response.InputValidationErrors?.ToList() ?? new List<InputValidationError>();

            output.NMValidationError = GetValidationErrorsAsString(output.NMValidationErrors, output.NMInputErrors);

            return output;
        }

        /// <summary>
        /// Example: errors A and B give "FPL validation failed", "ERRORS:", "A: …" and "B: …" on
        /// separate lines. Once a "(R)ROUTE152" error is reached, the whole validation text becomes
        /// just its description and the loop stops. With no errors of either kind, the result is an
        /// empty string.
        /// </summary>
        private string GetValidationErrorsAsString(List<IFPSError> validationErrors, List<InputValidationError> inputErrors)
        {
            var errorStringList = new List<string>();

            if (validationErrors.Count > 0)
            {
                var validateStr = "FPL validation failed" + Environment.NewLine + "ERRORS:";
                foreach (var error in validationErrors)
                {
                    if (((ASNMError)error).Code.ToUpperInvariant() == "(R)ROUTE152")
                    {
                        validateStr = $"{((ASNMError)error).Description}";
                        break;
                    }

                    validateStr = $"{validateStr}{Environment.NewLine}{((ASNMError)error).Code}: {((ASNMError)error).Description}";
                }

                errorStringList.Add(validateStr);
            }

            if (inputErrors.Count > 0)
            {
                var inputStr = "FPL input failed" + Environment.NewLine + "ERRORS:";
                foreach (var error in inputErrors)
                {
                    inputStr = $"{inputStr}{Environment.NewLine}{((ASNMError)error).Code}: {((ASNMError)error).Description}";
                }

                errorStringList.Add(inputStr);
            }

            return string.Join(Environment.NewLine, errorStringList);
        }
    }
}
