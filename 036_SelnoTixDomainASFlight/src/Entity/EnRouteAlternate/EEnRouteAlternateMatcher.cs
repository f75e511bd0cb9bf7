/*
 * Matches en-route alternate configurations against a flight specification by combining eight
 * rules in an AND chain, so a configuration is returned only if every rule passes. Each rule uses
 * EmptyAction.TrueOnEitherEmpty, so a criterion left empty on either side does not exclude a
 * configuration. The chain is built once in the constructor. GetEnRouteAlternates then asks the
 * base matcher which of the configurations given to the constructor satisfy it for a given spec.
 */
namespace SelnoTix.Domain.ASFlight.Entity.EnRouteAlternate
{
    using System;
    using System.Collections.Generic;
    using ASFlight.FlightSpecification;
    using Utilities.ASRuleEngine;

    public class EEnRouteAlternateMatcher : ASMatcher<EFlightSpecification, EEnRouteAlternate>
    {
        public EEnRouteAlternateMatcher(IEnumerable<EEnRouteAlternate> alternates)
            : base(alternates)
        {
            var ruleChain = new AndRuleChain<EFlightSpecification, EEnRouteAlternate>();

            // Whitespace is removed and case is ignored before comparing, so a configured "ab 12"
            // matches a flight number "AB12".
            ruleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EEnRouteAlternate>(
                (flightSpec) => flightSpec.FLTNumber,
                (stdAlt) => stdAlt.FltNumber,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                removeWhiteSpace: true,
                ignoreCase: true,
                description:
                    "Returns true if the 'Flight number' in the EnRoute Alternate configuration is empty or if it's equal to the flight number on the Flight Specification"));
            // The spec's aircraft is looked up in the configured TypeOfAircraft list.
            ruleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => flightSpec.Aircraft,
                stdAlt => stdAlt.TypeOfAircraft,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'Type Of Aircraft' in the EnRoute Alternate configuration is empty or if it's equal to the aircraft type on the Flight Specification"));
            // This is the only rule without a description; it selects configurations whose
            // IsActive is true.
            ruleChain.AddRule(new SimplePropertySelectionRule<EFlightSpecification, EEnRouteAlternate>(
                stdAlt => stdAlt.IsActive,
                true,
                EmptyAction.TrueOnEitherEmpty));
            // The weekday comes from DepartureTime, while the date and time rules below use
            // EstimatedArrivalTime.
            ruleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => flightSpec.DepartureTime.DayOfWeek,
                stdAlt => stdAlt.Weekdays,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'Day Of week' in the EnRoute Alternate configuration is empty or if it's equal to the day of week of the DepartureTime on the Flight Specification"));
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => new DateTime?(flightSpec.EstimatedArrivalTime),
                stdAlt => stdAlt.FromDate,
                CompareRequirement.BiggerThanOrEqual,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'From Date' in the EnRoute Alternate configuration is empty or if it's bigger than or equal to the ScheduledTimeOfArrival on the Flight Specification"));
            // One day is added to ToDate, so a ToDate held at midnight still admits arrivals later
            // on that same day, such as 23:00. A null ToDate stays null and is handled by the
            // empty action.
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => new DateTime?(flightSpec.EstimatedArrivalTime),
                stdAlt => stdAlt.ToDate.HasValue ? new DateTime?(stdAlt.ToDate.Value.AddDays(1)) : stdAlt.ToDate,
                CompareRequirement.SmallerThanOrEqual,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'To Date' in the EnRoute Alternate configuration is empty or if it's smaller than or equal to the ScheduledTimeOfArrival on the Flight Specification"));
            // Only the time of day is compared here, separately from the date rules. FromTime and
            // ToTime therefore limit the arrival time on every day in the date range, rather than
            // marking the start and end of one continuous period.
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => new TimeSpan?(flightSpec.EstimatedArrivalTime.TimeOfDay),
                stdAlt => stdAlt.FromTime,
                CompareRequirement.BiggerThanOrEqual,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'From Time' in the EnRoute Alternate configuration is empty or if it's bigger than or equal to the time-part of the ScheduledTimeOfArrival on the Flight Specification"));
            ruleChain.AddRule(new PropertyCompareRule<EFlightSpecification, EEnRouteAlternate>(
                flightSpec => new TimeSpan?(flightSpec.EstimatedArrivalTime.TimeOfDay),
                stdAlt => stdAlt.ToTime,
                CompareRequirement.SmallerThanOrEqual,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description:
                "Returns true if the 'To Time' in the EnRoute Alternate configuration is empty or if it's smaller than or equal to the time-part of the ScheduledTimeOfArrival on the Flight Specification"));

            // Rule is assigned only after all eight rules have been added to the chain.
            this.Rule = ruleChain;
        }

        /// <summary>
        /// Returns whatever GetMatches yields for this spec; no further filtering or ordering is
        /// done here.
        /// </summary>
        public IEnumerable<EEnRouteAlternate> GetEnRouteAlternates(
            EFlightSpecification flightSpec)
        {
            return this.GetMatches(flightSpec);
        }
    }
}
