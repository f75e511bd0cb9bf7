/*
 * Identifies a flight by its Std timestamp, flight identifier, and departure and arrival airports.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightTypeData
    {
        /// <summary>
        /// Non-nullable, so when unset this holds DateTime.MinValue.
        /// </summary>
        public DateTime Std;
        public string FlightIdentifier;
        public AirportIdentificationTypeData DepartureAirport;
        public AirportIdentificationTypeData ArrivalAirport;
    }
}
