/*
 * Describes auto-upload configuration entries, each keyed by flight number, tail number, route
 * airports, weekdays and a date range, and selects the entries that apply to a given flight
 * specification. The matcher's constructor builds an AND chain of seven rules, one per field, and
 * assigns it to Rule. Each rule passes when the value on either side is empty. GetAutoUploads then
 * hands the specification to the base GetMatches over the entries given at construction. Equals
 * and GetIdentifier cover all seven fields, so an entry counts as distinct whenever any field
 * differs.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Linq;
using System.Linq.Expressions;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload
{
    /// <summary>
    /// When EFlightAutoUploadMatcher tests an entry, an empty field here counts as a match for any
    /// flight.
    /// </summary>
    public class EFlightAutoUpload : IEFlightAutoUpload, IEquatable<EFlightAutoUpload>, Identifiable<string>
    {
        public string FlightNumber { get; set; }
        public string TailNumber { get; set; }
        public string DepartureAirportIdentifier { get; set; }
        public string DestinationAirportIdentifier { get; set; }
        public List<DayOfWeek> WeekDays { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }

        /// <summary>
        /// Throws on a null argument or a null string field on this instance. WeekDays is compared
        /// by its days in order, so two rules with equal but separate day lists are equal.
        /// </summary>
        public bool Equals(EFlightAutoUpload other)
        {
            if (FlightNumber.Equals(other.FlightNumber) &&
                TailNumber.Equals(other.TailNumber) &&
                DepartureAirportIdentifier.Equals(other.DepartureAirportIdentifier) &&
                DestinationAirportIdentifier.Equals(other.DestinationAirportIdentifier) &&
                (WeekDays == other.WeekDays || (WeekDays != null && other.WeekDays != null && WeekDays.SequenceEqual(other.WeekDays))) &&
                FromDate.Equals(other.FromDate)
                && ToDate.Equals(other.ToDate))
            {
                return true;
            }

            return false;

        }

        /// <summary>
        /// For FlightNumber "123", TailNumber "T1", airports "A" and "B", WeekDays Monday and
        /// Friday, and no dates, this gives "123:T1:A:B:Monday,Friday:::". Null strings and dates
        /// add nothing, so unlike Equals this does not throw on them.
        /// </summary>
        public string GetIdentifier()
        {
            // WeekDays contributes its days, so rules differing only in weekdays get different
            // identifiers.
            return FlightNumber + ":" + TailNumber + ":" + DepartureAirportIdentifier + ":" + DestinationAirportIdentifier + ":" + (WeekDays == null ? "" : string.Join(",", WeekDays)) + ":" + FromDate + ":" + ToDate + ":";
        }
    }

    public class EFlightAutoUploadMatcher : ASMatcher<EFlightSpecification, EFlightAutoUpload>
    {
        public EFlightAutoUploadMatcher(IEnumerable<EFlightAutoUpload> searchObjects) : base(searchObjects)
        {
            // An entry matches only if every rule in the chain passes.
            var matchRule = new AndRuleChain<EFlightSpecification, EFlightAutoUpload>();

            // With TrueOnEitherEmpty, a blank flight number on either the entry or the
            // specification passes; the three string rules after it behave the same way.
            matchRule.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => { return flightSpec.FLTNumber; },
                (flightNoUpload) => { return flightNoUpload.FlightNumber; },
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                "Returns true if the 'Flight Number' in the FlightAutoUpload configuration is empty or if it's equal to the flight number on the Flight Specification"));
            // The tail number is read through flightSpec.Aircraft, and the airport rules below
            // read through DepartureAirport and DestinationAirport.
            matchRule.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => { return flightSpec.Aircraft.TailNumber; },
                (flightNoUpload) => { return flightNoUpload.TailNumber; },
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                "Returns true if the 'Tail number' in the FlightAutoUpload configuration is empty or if it's equal to the tail number on the Flight Specification"));
            matchRule.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => { return flightSpec.DepartureAirport.Identifier; },
                (flightNoUpload) => { return flightNoUpload.DepartureAirportIdentifier; },
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                "Returns true if the 'Departure Airport' in the FlightAutoUpload configuration is empty or if it's equal to the departure airport on the Flight Specification"));
            matchRule.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => { return flightSpec.DestinationAirport.Identifier; },
                (flightNoUpload) => { return flightNoUpload.DestinationAirportIdentifier; },
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                "Returns true if the 'Destination Airport' in the FlightAutoUpload configuration is empty or if it's equal to the destination airport on the Flight Specification"));
            // Passes when the departure's DayOfWeek is in WeekDays or WeekDays is empty; for
            // example, Monday and Friday match a Friday departure but not a Sunday one.
            matchRule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => flightSpec.DepartureTime.DayOfWeek,
                (flightNoUpload) => flightNoUpload.WeekDays,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Weekdays' in the FlightAutoUpload configuration is empty or if it matches the day of week of the departure time on the Flight Specification"));
            // FromDate is compared with its time of day as stored, while ToDate below is widened
            // to cover its whole day.
            matchRule.AddRule(new PropertyCompareRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => flightSpec.DepartureTime,
                (flightNoUpload) => flightNoUpload.FromDate,
                CompareRequirement.BiggerThan,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'From time' in the FlightAutoUpload configuration is empty or if it's before or equal to the departure time on the Flight Specification"));
            // Less with the day after ToDate means the departure must be on or before the ToDate
            // day, so departures later on that day are included.
            matchRule.AddRule(new PropertyCompareRule<EFlightSpecification, EFlightAutoUpload>(
                (flightSpec) => flightSpec.DepartureTime,
                (flightNoUpload) => flightNoUpload.ToDate.HasValue ? flightNoUpload.ToDate.Value.AddDays(1) : flightNoUpload.ToDate,
                CompareRequirement.SmallerTham,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'To Time' in the FlightAutoUpload configuration is empty or if it's after or equal to the departure time on the Flight Specification"));

            // Rule is assigned once the chain holds all seven rules.
            Rule = matchRule;
        }

        /// <summary>
        /// Passes the specification to the base GetMatches, which runs over the entries given to
        /// the constructor.
        /// </summary>
        public IEnumerable<IEFlightAutoUpload> GetAutoUploads(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
