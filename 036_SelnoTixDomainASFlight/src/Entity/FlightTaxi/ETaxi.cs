/*
 * Describes taxi fuel and time values for an airport, with optional aircraft types, runway, time
 * windows, date range and takeoff and landing flags. Equals and GetIdentifier use only the
 * aircraft types, the airport, the four fuel and time integers and, in Equals alone, the runway.
 * The time windows, dates and active flags play no part in either.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightTaxi
{
    public class ETaxi : IETaxi, Identifiable<string>, IEquatable<ETaxi>
    {
        #region Properties

        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }

        public string AirportIdentifier { get; set; }
        public int FuelOut { get; set; }
        public int FuelIn { get; set; }
        public int TimeOut { get; set; }
        public int TimeIn { get; set; }
        public string RunwayId { get; set; }
        public TimeSpan? FromTime { get; set; }
        public TimeSpan? ToTime { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        public bool ActiveLanding { get; set; }
        public bool ActiveTakeoff { get; set; }

        #endregion

        #region Methods

        public bool Equals(ETaxi other)
        {
            if (other == null)
                return false;
            // The aircraft lists match when both hold the same reference, including both null, or
            // when both are non-null with equal elements in the same order; exactly one null list
            // gives false.
            return (ReferenceEquals(TypeOfAircraft, other.TypeOfAircraft) ||
                    (TypeOfAircraft != null && other.TypeOfAircraft != null &&
                     TypeOfAircraft.SequenceEqual(other.TypeOfAircraft))) &&
                AirportIdentifier == other.AirportIdentifier &&
                string.Equals(RunwayId, other.RunwayId) &&
                FuelOut == other.FuelOut &&
                FuelIn == other.FuelIn &&
                TimeIn == other.TimeIn &&
                TimeOut == other.TimeOut;
        }

        public string GetIdentifier()
        {
            // The field order is fuel out, time out, fuel in, time in: aircraft identifiers a1 and
            // a2 at airport X with 10, 5, 8, 4 give "a1,a2:X:10:5:8:4". RunwayId is left out, so
            // entries that differ only by runway share an identifier.
            return string.Format("{0}:{1}:{2}:{3}:{4}:{5}",
                string.Join(",", (TypeOfAircraft ?? Enumerable.Empty<IEAircraft>()).Select(a => a.GetIdentifier())),
                AirportIdentifier,
                FuelOut,
                TimeOut,
                FuelIn,
                TimeIn);
        }

        #endregion
    }
}
