/*
 * Chooses the standard alternate configurations that fit a flight specification. The constructor
 * builds an AND chain of nine rules from the rule engine, each comparing a value from the flight
 * specification with a value from a standard alternate, and stores it in the inherited Rule
 * property; GetStandardAlternates hands the flight specification to the inherited GetMatches. The
 * EmptyAction on each rule decides how missing values count, and all but the first rule use
 * TrueOnEitherEmpty.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification; using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.StandardAlternate
{
  public class EStandardAlternateMatcher : ASMatcher<EFlightSpecification, EStandardAlternate>
  {
    public EStandardAlternateMatcher(IEnumerable<EStandardAlternate> alternates) : base(alternates)
    {
      AndRuleChain<EFlightSpecification, EStandardAlternate> rule = new AndRuleChain<EFlightSpecification, EStandardAlternate>();
      // A null airport on either side is mapped to an empty identifier before comparing, so the
      // EmptyAction, rather than a null dereference, decides that case.
      rule.AddRule(
        new PropertyEqualsRule<EFlightSpecification, EStandardAlternate>(flightSpec => flightSpec.DestinationAirport == null ? string.Empty : flightSpec.DestinationAirport.Identifier,
          stdAlt => stdAlt.DestinationAirport == null ? string.Empty : stdAlt.DestinationAirport.Identifier,
          EmptyAction.FalseOnBothEmpty,
          "Returns true if the 'Destination airport' in the Standard Alternate configuration is equal to the destination airport on the Flight Specification. If the destination airport in both the Standard Alternate configuration and on the Flight Specification is empty, then return false")
      );
      rule.AddRule(
        new StringPropertyEqualsRule<EFlightSpecification, EStandardAlternate>(flightSpec => flightSpec.FLTNumber, stdAlt => stdAlt.FltNumber,
          EmptyAction.TrueOnEitherEmpty, true, true,
          "Returns true if the 'Flight number' in the Standard Alternate configuration is empty or if it's equal to the flight number on the Flight Specification")
      );
      rule.AddRule(
        new SearchSequenceContainsRule<EFlightSpecification, EStandardAlternate>(flightSpec => flightSpec.Aircraft, stdAlt => stdAlt.TypeOfAircraft,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'Type Of Aircraft' in the Standard Alternate configuration is empty or if it's equal to the aircraft type on the Flight Specification")
      );
      // Selects on the alternate's IsActive flag against the value true; this rule reads nothing
      // from the flight specification.
      rule.AddRule(
        new SimplePropertySelectionRule<EFlightSpecification, EStandardAlternate>(stdAlt => stdAlt.IsActive, true, EmptyAction.TrueOnEitherEmpty)
      );
      // The weekday comes from the departure time, while the date and time rules below use the
      // estimated arrival time.
      rule.AddRule(
        new SearchSequenceContainsRule<EFlightSpecification, EStandardAlternate>(flightSpec => flightSpec.DepartureTime.DayOfWeek, stdAlt => stdAlt.Weekdays,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'Day Of week' in the Standard Alternate configuration is empty or if it's equal to the day of week of the DepartureTime on the Flight Specification"));
      // The arrival time is cast to DateTime? so both selectors return the same nullable type the
      // comparison needs.
      rule.AddRule(
        new PropertyCompareRule<EFlightSpecification, EStandardAlternate>(
          flightSpec => (DateTime?)flightSpec.EstimatedArrivalTime,
          stdAlt => stdAlt.FromDate,
          CompareRequirement.BiggerThanOrEqual,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'From Date' in the Standard Alternate configuration is empty or if it's bigger than or equal to the ScheduledTimeOfArrival on the Flight Specification")
      );
      // Adding a day makes the whole last day count: a ToDate at midnight of day D becomes
      // midnight of D+1, so an arrival at 18:00 on D still passes.
      rule.AddRule(
        new PropertyCompareRule<EFlightSpecification, EStandardAlternate>(
          flightSpec => (DateTime?)flightSpec.EstimatedArrivalTime,
          stdAlt => stdAlt.ToDate.HasValue ? (DateTime?)stdAlt.ToDate.Value.AddDays(1) : stdAlt.ToDate,//adding a day so that it includes the end date
          CompareRequirement.SmallerThanOrEqual,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'To Date' in the Standard Alternate configuration is empty or if it's smaller than or equal to the ScheduledTimeOfArrival on the Flight Specification")
      );
      // Only the time of day is compared here, so the date part of the arrival is ignored.
      rule.AddRule(
        new PropertyCompareRule<EFlightSpecification, EStandardAlternate>(
          flightSpec => (TimeSpan?)flightSpec.EstimatedArrivalTime.TimeOfDay,
          stdAlt => stdAlt.FromTime,
          CompareRequirement.BiggerThanOrEqual,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'From Time' in the Standard Alternate configuration is empty or if it's bigger than or equal to the time-part of the ScheduledTimeOfArrival on the Flight Specification")
      );
      rule.AddRule(
        new PropertyCompareRule<EFlightSpecification, EStandardAlternate>(
          flightSpec => (TimeSpan?)flightSpec.EstimatedArrivalTime.TimeOfDay,
          stdAlt => stdAlt.ToTime,
          CompareRequirement.SmallerThanOrEqual,
          EmptyAction.TrueOnEitherEmpty,
          "Returns true if the 'To Time' in the Standard Alternate configuration is empty or if it's smaller than or equal to the time-part of the ScheduledTimeOfArrival on the Flight Specification")
      );
      // The chain is assigned to Rule only after all nine rules have been added.
      Rule = rule;
    }

    /// <summary>
    /// Returns whatever the inherited GetMatches yields for this flight specification under the
    /// rule chain.
    /// </summary>
    public IEnumerable<EStandardAlternate> GetStandardAlternates(EFlightSpecification flightSpec)
    {
      return GetMatches(flightSpec);
    }
  }
}
