/*
 * Selects the no-upload entries that apply to one flight specification. The constructor hands the
 * candidate entries to the ASMatcher base and builds an AndRuleChain with eight rules, one per
 * entry field, each set to EmptyAction.TrueOnEitherEmpty. It then stores the chain as Rule.
 * GetNoUploads returns the base class's matches for a given specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.ASFlight.Entity.FlightNoUpload
{
    public class EFlightNoUploadMatcher : ASMatcher<EFlightSpecification, EFlightNoUpload>
    {
        public EFlightNoUploadMatcher(IEnumerable<EFlightNoUpload> searchObjects) : base(searchObjects)
        {
            var ruleChain = new AndRuleChain<EFlightSpecification, EFlightNoUpload>();
            // The single Aircraft of the specification is checked against the entry's
            // TypeOfAircraft sequence, so one entry can list several aircraft types.
            ruleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.Aircraft,
                    flightNoUpload => flightNoUpload.TypeOfAircraft,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Type Of Aircraft' in the NoUploads configuration is empty or if it's equal" +
                    " to the aircraft type on the Flight Specification"));
            // The comparison ignores case, so a specification number "ab123" meets an entry number
            // "AB123".
            ruleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.FLTNumber,
                    flightNoUpload => flightNoUpload.FlightNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: true,
                    description: "Returns true if the 'Flight Number' in the NoUploads configuration is empty" +
                    " or if it's equal to the flight number on the Flight Specification"));
            // The selector goes through flightSpec.Aircraft, and the airport rules below go
            // through DepartureAirport and DestinationAirport in the same way.
            ruleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.Aircraft.TailNumber,
                    flightNoUpload => flightNoUpload.TailNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: true,
                    description: "Returns true if the 'Tail number' in the NoUploads configuration is empty"
                    + " or if it's equal to the tail number on the Flight Specification"));
            ruleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.DepartureAirport.Identifier,
                    flightNoUpload => flightNoUpload.DepartureAirportIdentifier,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: true,
                    description: "Returns true if the 'Departure Airport' in the NoUploads configuration is empty"
                    + " or if it's equal to the departure airport on the Flight Specification"));
            ruleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.DestinationAirport.Identifier,
                    flightNoUpload => flightNoUpload.DestinationAirportIdentifier,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: true,
                    description: "Returns true if the 'Destination Airport' in the NoUploads configuration is empty"
                    + " or if it's equal to the destination airport on the Flight Specification"));
            // Only the day of week of DepartureTime is used, so a Monday departure meets an entry
            // whose WeekDays contains Monday, whatever the date.
            ruleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.DepartureTime.DayOfWeek,
                    flightNoUpload => flightNoUpload.WeekDays,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Weekdays' in the FlightNoUploads configuration is empty or if it" +
                    " matches the day of week of the departure time on the Flight Specification"));
            // This rule compares the full DepartureTime, including time of day, against FromDate.
            // The to-date rule below compares only DepartureTime.Date, so with a ToDate at
            // midnight a departure late on that same day still passes.
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.DepartureTime,
                    flightNoUpload => flightNoUpload.FromDate,
                    CompareRequirement.BiggerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'From time' in the FlightNoUploads configuration is empty or if it's " +
                    "before or equal to the departure time on the Flight Specification"));
            // The departure date must be on or before the to date; with both dates missing, any
            // departure time passes.
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EFlightNoUpload>(
                    flightSpec => flightSpec.DepartureTime.Date,
                    flightNoUpload => flightNoUpload.ToDate,
                    CompareRequirement.SmallerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'To Time' in the FlightNoUploads configuration is empty or if it's " +
                    "after or equal to the departure time on the Flight Specification"));
            Rule = ruleChain;
        }

        /// <summary>
        /// Gives the base matches for the specification, typed as IEFlightNoUpload.
        /// </summary>
        public IEnumerable<IEFlightNoUpload> GetNoUploads(EFlightSpecification flightSpec)
        {
            return base.GetMatches(flightSpec);
        }
    }
}
