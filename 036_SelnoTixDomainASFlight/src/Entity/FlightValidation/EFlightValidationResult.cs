/*
 * Holds the result of checking a route against two sources, NAVData and the NM validation system,
 * and turns it into a readable message. Callers set the flags and error strings. ResultAsText
 * reads only IsValid, IsNMValid and the two error strings, not the NM error lists.
 */
using SelnoTix.Domain.ASRoute;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightValidation
{
    public class EFlightValidationResult
    {
        bool m_IsValid;
        bool m_IsNMValid;
        EFlightRoute m_Route;
        string m_ValidationError;
        string m_NMValidationError;

        public bool IsValid { get => m_IsValid; set => m_IsValid = value; }
        public bool IsNMValid { get => m_IsNMValid; set => m_IsNMValid = value; }
        public EFlightRoute Route { get => m_Route; set => m_Route = value; }
        public string ValidationError { get => m_ValidationError; set => m_ValidationError = value; }
        public string NMValidationError { get => m_NMValidationError; set => m_NMValidationError = value; }
        public List<IFPSError> NMValidationErrors { get; set; }
        public List<InputValidationError> NMInputErrors { get; set; }

        /// <summary>
        /// The checks run in order. If NAV is valid but NM is not, it returns the combined message
        /// with NMValidationError. If NAV is invalid, it returns ValidationError alone and ignores
        /// the NM state. If both are valid, it returns the fixed success text.
        /// </summary>
        public string ResultAsText()
        {
            var result = "";
            if (IsValid && !IsNMValid)
            {
                return string.Format("The route is valid according to NAVData, but not according to the NM validation system.\r\nValidation Error:\r\n{0}", NMValidationError);
            }

            if (!IsValid)
            {
                return ValidationError;
            }

            if (IsValid && IsNMValid)
            {
                return "The route is valid according to NAVData and the NM validation system";
            }

            return result;
        }
    }    
}
