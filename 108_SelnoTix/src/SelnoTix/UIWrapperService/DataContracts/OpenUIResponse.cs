/*
 * Data contracts of the reply to opening the runway analysis UI: validity, error text,
 * cancellation flag and message, plus a calculation result that lists one entry per airport with
 * its flap, runway, limit code, weights and weather. TranslateException marks a request or reply
 * that cannot be converted to or from the UI's messages.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    /// <summary>
    /// Reply of ICallUIService.OpenGarneRixUI: the results the user accepted in the GarneRix UI, or
    /// IsValid false and the error.
    /// </summary>
    [DataContract(Name = "OpenUIResponse")]
    public class OpenUIResponse
    {
        [DataMember]
        public bool IsValid { get; set; }

        [DataMember]
        public string Error { get; set; }

        [DataMember]
        public bool Cancelled { get; set; }

        /// <summary>Switch messages of the results.</summary>
        [DataMember]
        public string Message { get; set; }

        [DataMember]
        public RWACalculationResult CalculationResult { get; set; }
    }

    [DataContract(Name = "RWACalculationResult")]
    public class RWACalculationResult
    {
        [DataMember]
        public List<AirportCalculationResult> AirportList { get; set; }

        /// <summary>
        /// Held as a string, while the request sends FlightSpecGuid as a Guid, so matching a reply
        /// to its request means converting one side first.
        /// </summary>
        [DataMember]
        public string FlightSpecGuid { get; set; }
    }

    [DataContract(Name = "AirportCalculationResult")]
    public class AirportCalculationResult
    {
        [DataMember]
        public string AirportICAOId { get; set; }

        [DataMember]
        public string Flap { get; set; }

        [DataMember]
        public KindOfAirport Kind { get; set; }

        [DataMember]
        public string LimitCode { get; set; }

        [DataMember]
        public Weight MaxQuickTurnaroundWeight { get; set; }

        [DataMember]
        public Weight MaxWeight { get; set; }

        [DataMember]
        public string Runway { get; set; }

        /// <summary>
        /// One result row per airport; the solution id is the only numeric key a row carries.
        /// </summary>
        [DataMember]
        public int SolutionID { get; set; }

        [DataMember]
        public WeatherConditions Weather { get; set; }
    }

    /// <summary>
    /// A request or reply that cannot be translated to or from the GarneRix messages.
    /// </summary>
    [Serializable]
    public class TranslateException : Exception
    {
        /// <summary>
        /// The three constructors follow the usual exception pattern, so the type can be thrown
        /// with no text, with a message, or wrapping the failure that stopped a translation.
        /// </summary>
        public TranslateException()
        {
        }

        public TranslateException(string message) : base(message)
        {
        }

        public TranslateException(string message, Exception inner) : base(message, inner)
        {
        }
    }
}
