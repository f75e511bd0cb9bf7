/*
 * Carries the flight number, departure airport, departure time and ATC call sign that the call
 * sign manager's lookups take.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public class ATCCallSignSpecification
    {
        public ATCCallSignSpecification(string fltNumber, string departureAirportIdentifier, DateTime departureTime, string atcCallSign)
        {
            FLTNumber = fltNumber;
            DepartureAirportIdentifier = departureAirportIdentifier;
            DepartureTime = departureTime;
            ATCCallSign = atcCallSign;
        }

        /// <summary>
        /// All four properties are get-only, so an instance cannot change after the constructor
        /// sets them.
        /// </summary>
        public string FLTNumber { get; }

        public string DepartureAirportIdentifier { get; }

        public DateTime DepartureTime { get; }

        public string ATCCallSign { get; }
    }
}
