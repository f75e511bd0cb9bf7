/*
 * Selects default aircraft configurations that fit a flight specification. The constructor passes
 * the candidate configurations to the ASMatcher base and builds one AndRuleChain of eight rules.
 * These rules compare the flight's destination, departure, flight number, aircraft type, tail
 * number, departure weekday and departure time against the matching fields of a configuration.
 * Every rule uses EmptyAction.TrueOnEitherEmpty, so a blank configuration field acts as a
 * wildcard, as the rule descriptions state. The finished chain is assigned to Rule once all rules
 * are added.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.FlightDefaultAircraftConfiguration
{
    public class EStandardConfigurationMatcher : SelnoTix.Utilities.ASRuleEngine.ASMatcher<EFlightSpecification, EDefaultAircraftConfiguration>
    {
        public EStandardConfigurationMatcher(System.Collections.Generic.IEnumerable<Entity.FlightDefaultAircraftConfiguration.EDefaultAircraftConfiguration> defaultAcConfigurations) :
            base(defaultAcConfigurations)
        {
            // Each rule added to this chain tests one field. The order of the AddRule calls is the
            // order in which the rules sit in the chain.
            var rule = new AndRuleChain<EFlightSpecification, EDefaultAircraftConfiguration>();
            // The flight's single destination identifier is looked up in the configuration's list
            // of destination identifiers.
            rule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EDefaultAircraftConfiguration>(
                flightSpec => flightSpec.DestinationAirport.Identifier,
                stdAlt => stdAlt.DestinationAirportIdentifiers,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Destination airport' in the Aircraft configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            rule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EDefaultAircraftConfiguration>(
                flightSpec => flightSpec.DepartureAirport.Identifier,
                stdAlt => stdAlt.DepartureAirportIdentifiers,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Departure airport' in the Aircraft configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            // This is the only rule that compares two plain strings rather than looking up a list.
            // With ignoreCase set, flight numbers differing only in letter case still match.
            rule.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EDefaultAircraftConfiguration>(flightSpec => flightSpec.FLTNumber, e => e.FlightNumber, EmptyAction.TrueOnEitherEmpty, ignoreCase: true,
                description: "Returns true if the 'FlightNumber' in the Aircraft configuration is empty or if it's equal to the FLTNumber on the Flight Specification"));

            rule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EDefaultAircraftConfiguration>(
                specProp: flightSpec => flightSpec.Aircraft.ATCInfo.TypeOfAircraft,
                searchProp: e => e.TypeOfAircrafts,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description: "Returns true if the 'Aircraft' in the Aircraft configuration is empty or if it's equal to the Aircraft on the Flight Specification"));

            rule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EDefaultAircraftConfiguration>(
                specProp: flightSpec => flightSpec.Aircraft.TailNumber,
                searchProp: e => e.TailNumbers,
                emptyAction: EmptyAction.TrueOnEitherEmpty,
                description: "Returns true if the 'Tail number' in the Mel configuration is empty or if it's equal to the tail number on the Flight Specification"));

            // The weekday of the departure time must appear in DayOfWeeks. A departure on a Monday
            // only matches configurations that list Monday or list no days at all.
            rule.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EDefaultAircraftConfiguration>(
                flightSpec => flightSpec.DepartureTime.DayOfWeek,
                stdAlt => stdAlt.DayOfWeeks,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'DayOfWeeks' in the Aircraft configuration is empty or if it's matches the DayOfWeek of the DepartureTime of the Flight Specification"));

            // The departure time is cast to DateTime? so it can be compared with the nullable
            // configuration dates. This rule and the next one bound the departure time from both
            // sides, between FromDate and ToDate.
            rule.AddRule(new PropertyCompareRule<EFlightSpecification, EDefaultAircraftConfiguration>(flightSpec => (DateTime?)flightSpec.DepartureTime, stdAlt => stdAlt.FromDate, CompareRequirement.SmallerTham, EmptyAction.TrueOnEitherEmpty,
                description: "Returns true if the 'From date' in the Aircraft configuration is empty or if it's before or equal to the departure time on the Flight Specification"));

            rule.AddRule(new PropertyCompareRule<EFlightSpecification, EDefaultAircraftConfiguration>(flightSpec => (DateTime?)flightSpec.DepartureTime, stdAlt => stdAlt.ToDate, CompareRequirement.BiggerThan, EmptyAction.TrueOnEitherEmpty,
                description: "Returns true if the 'To date' in the Aircraft configuration is empty or if it's after or equal to the departure time on the Flight Specification"));

            // Rule is set only after every AddRule call, so the chain is complete when it is
            // assigned.
            Rule = rule;
        }
    }
}
