/*
 * Holds the state of one flight validation request: the flight log sent, a sanitized request text
 * with a hash code passed alongside it, start and finish times, and the result. The constructor
 * sets neither CompleteTime nor Output, so they stay DateTime.MinValue and null until a caller
 * assigns them.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices;
using Unity;
using Unity.Resolution;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling {
    internal class NMValidation : INMValidation {
        public NMValidation(DateTime beginTime, string sanitizedRequestText, int sanitizedRequestHashCode, EDTOFlightLog input) {
            BeginTime = beginTime;
            SanitizedRequestText = sanitizedRequestText;
            SanitizedRequestHashCode = sanitizedRequestHashCode;
            Input = input;
        }

        public DateTime BeginTime { get; set; }
        public DateTime CompleteTime { get; set; }
        public string SanitizedRequestText { get; set; }
        public int SanitizedRequestHashCode { get; set; }
        /// <summary>
        /// Get-only, so the flight log is fixed once the constructor has run.
        /// </summary>
        public EDTOFlightLog Input { get; }
        public EFlightValidationResult Output { get; set; }
    }
}
