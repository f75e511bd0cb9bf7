/*
 * Holds a fuel statistic for a departure and destination pair and a set of aircraft types, with a
 * flight count, two statistic values and notes. Identity and equality use only the aircraft set
 * and the two ICAO codes, not the statistic values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FuelStatistics
{
    public class EFuelStatistic : IEFuelStatistic, Identifiable<string>, IEquatable<EFuelStatistic>
    {
        public string DepartureAirportIcaoCode { get; set; }
        public string DestinationAirportIcaoCode { get; set; }
        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
       
        public int? NumberOfFlights { get; set; }
        public int? StatisticPercent95 { get; set; }
        public int? StatisticPercent99 { get; set; }
        public string Notes { get; set; }

        /// <summary>
        /// The aircraft list starts empty rather than null, so GetIdentifier and Equals can
        /// enumerate it. Equals dereferences both ICAO codes of this instance, so they must be set
        /// before comparing.
        /// </summary>
        public EFuelStatistic()
        {
            DepartureAirportIcaoCode = null;
            DestinationAirportIcaoCode = null;
            TypeOfAircraft = new List<IEAircraft>();
            NumberOfFlights = null;
            StatisticPercent95 = null;
            StatisticPercent99 = null;
            Notes = null;
        }

        /// <summary>
        /// Types with identifiers A and B from X to Y give "A,B:X:Y"; an empty aircraft list gives
        /// ":X:Y".
        /// </summary>
        public string GetIdentifier()
        {
            // The aircraft sequence is concatenated via the identifiers of its items.
            return string.Join(",", TypeOfAircraft.Select(a => a.GetIdentifier())) + ":" + DepartureAirportIcaoCode + ":" + DestinationAirportIcaoCode;
        }

        /// <summary>
        /// Aircraft are compared in order, so the same types in another order are unequal.
        /// NumberOfFlights, the statistic values and Notes are ignored, and a null other gives
        /// false.
        /// </summary>
        public bool Equals(EFuelStatistic other)
        {
            return 
                other != null && 
                other.TypeOfAircraft != null && TypeOfAircraft.SequenceEqual(other.TypeOfAircraft) && 
                DepartureAirportIcaoCode.Equals(other.DepartureAirportIcaoCode) && 
                DestinationAirportIcaoCode.Equals(other.DestinationAirportIcaoCode);
        }
    }


}
