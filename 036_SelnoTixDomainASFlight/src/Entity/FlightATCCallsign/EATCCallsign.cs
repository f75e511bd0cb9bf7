using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign
{
    /// <summary>
    /// A configuration of ATCCallsign to be replaced depending on the filter parameters
    /// </summary>
    public class EATCCallsign : IEATCCallsign, IEquatable<EATCCallsign>, Identifiable<string>
    {
        /// <summary>
        /// The commercial or company flightnumber. The CommercialFlightnumber is the original callsign that should be replaced
        /// </summary>
        public string CommercialFlightNumber { get; set; }

        /// <summary>
        /// The ATCFlightnumber/ATCCallsign. The replacement callign depending on the filter parameters
        /// </summary>
        public string ATCCallsign { get; set; }

        /// <summary>
        /// The filter parameter Departure airport
        /// </summary>
        public IAirport DepartureAirport { get; set; }

        /// <summary>
        /// The filter parameter Weekdays
        /// </summary>
        public List<DayOfWeek> Weekdays { get; set; }

        /// <summary>
        /// The filter parameter From time
        /// </summary>
        public DateTime? FromTime { get; set; }

        /// <summary>
        /// The filter parameter To date
        /// </summary>
        public DateTime? ToTime { get; set; }

        /// <summary>
        /// A internal comment for the ATC Callsign replacement
        /// </summary>
        public string InternalComment { get; set; }

        /// <summary>
        /// Checks if the callsigns are the same
        /// </summary>
        /// <param name="other">The object to be compared with</param>
        /// <returns>True if the Commercial flightnumber (Original callsign), the ATC callsign, the departure airport, from time and to time configurations are the same</returns>
        public bool Equals(EATCCallsign other)
        {
            // Weekdays and InternalComment are not compared, so two configurations that differ
            // only in those count as equal. A null other throws.
            if (CommercialFlightNumber == other.CommercialFlightNumber && ATCCallsign == other.ATCCallsign)
            {
                // Nullable equality makes two unset times equal, while an unset time never equals
                // a set one.
                if (FromTime.Equals(other.FromTime))
                {
                    if (ToTime.Equals(other.ToTime))
                    {
                        return Equals(DepartureAirport, other.DepartureAirport);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// The identifier that identifies this callsign configuration
        /// </summary>
        /// <returns>A combination of the Commercial flightnumber (Original callsign) and the ATCCallsign (Callsign to be replaced with)</returns>
        public string GetIdentifier()
        {
            // Only the two callsigns go into the identifier, so configurations that differ only in
            // airport, weekdays or times get the same string, for example "ABC123:XYZ45".
            return CommercialFlightNumber + ":" + ATCCallsign;
        }
    }
}
