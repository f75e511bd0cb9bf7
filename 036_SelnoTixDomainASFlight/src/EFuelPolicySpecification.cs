/*
 * Holds the matching criteria and the values of a fuel load policy, and defines equality through a
 * semicolon-joined identifier built from the aircraft names, airports, weekdays, tail number,
 * traffic load and flight number. The policy type, values, company fuel, value time, gain-loss and
 * comment play no part, so two specifications that differ only in those fields are Equal.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.Domain.ASFlight
{
    public class EFuelPolicySpecification :
        IEFuelPolicySpecification
        
    {
        public List<IEAircraft> Aircrafts { get; set; }
        public List<DayOfWeek> WeekDays { get; set; }
        public string TailNumber { get; set; }
        public IAirport DepAirport { get; set; }
        public IAirport DestAirport { get; set; }
        public FuelLoadPolicyType PolicyType { get; set; }
        public NextLegFuelPolicySettings NextLegFuelPolicy { get; set; }
        public double CompanyFuel { get; set; }
        public double Value { get; set; }
        public ASMass TrafficLoad { get; set; }
        public int MinimumGainloss { get; set; }
        public string FlightNumber { get; set; }
        public string ValueTime { get; set; }

        /// <summary>
        /// Compares the identifiers, so it throws if either side's Aircrafts list is null.
        /// </summary>
        public bool Equals(IEFuelPolicySpecification other)
        {
            if (other == null)
            {
                return false;
            }

            return GetIdentifier().Equals(other.GetIdentifier());
        }

        public string GetIdentifier()
        {
            // A null Aircrafts makes Aggregate throw ArgumentNullException; each name gets a
            // trailing semicolon, so aircraft A and B give "A;B;".
            string identifier = (Aircrafts.Aggregate("", (current, ac) => current + ac.Name + ";"));

            if (DepAirport != null)
            {
                identifier += DepAirport.Identifier;
            }
            // Each separator is added even when its airport is missing, so two missing airports
            // still leave ";;" after the aircraft names.
            identifier += ";";
            if (DestAirport != null)
            {
                identifier += DestAirport.Identifier;
            }
            identifier += ";";

            if (WeekDays != null)
            {
                identifier = WeekDays.Aggregate(identifier, (current, weekday) => current + weekday + ";");
            }

            // TailNumber is appended on every call; a null tail number concatenates as empty text.
            identifier += TailNumber + ";";

            // Traffic load and flight number add a segment only when present; the load appears
            // through its string conversion.
            if (TrafficLoad != null)
            {
                identifier += TrafficLoad + ";";
            }

            if (FlightNumber != null)
            {
                identifier += FlightNumber + ";";
            }

            return identifier;
        }

        public string Comment { get; set; }
    }
}
