/*
 * Selects the taxi configurations that apply to a flight's departure. The constructor hands the
 * taxi list to the base class, builds a chain of rules comparing the flight specification with
 * each ETaxi, and assigns that chain to Rule. GetTaxiItems then passes a specification to the
 * inherited GetMatches. Every rule is built with EmptyAction.TrueOnEitherEmpty, so a blank value
 * on either side is handled by that setting rather than compared.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASRuleEngine;
using System;
using System.Collections.Generic;
using static SelnoTix.Utilities.ASRuleEngine.PropertyCompareRule<SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification, SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxi>;

namespace SelnoTix.Domain.ASFlight.Entity.FlightTaxi
{
    public class EDepartureTaxiMatcher : ASMatcher<EFlightSpecification, ETaxi>
    {
        /// <summary>
        /// The base class receives the taxi list before any rule exists; Rule is only set as the
        /// last step here.
        /// </summary>
        public EDepartureTaxiMatcher(IEnumerable<ETaxi> taxiList) : base(taxiList)
        {            
            var andRules = new AndRuleChain<EFlightSpecification, ETaxi>();

            andRules.AddRule(new SearchSequenceContainsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.Aircraft,
                taxi => taxi.TypeOfAircraft, 
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'Type Of Aircraft' in the Taxi configuration is empty or if it's equal to the aircraft on the Flight Specification"));
            // A missing departure airport and an airport whose Identifier is null or empty both
            // become null. An empty string therefore falls under the empty handling instead of
            // being compared with the taxi's AirportIdentifier.
            andRules.AddRule(new StringPropertyEqualsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DepartureAirport is null ? null : string.IsNullOrEmpty(flightSpec.DepartureAirport.Identifier) ? null : flightSpec.DepartureAirport.Identifier,
                taxi => taxi.AirportIdentifier,
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                $"Returns true if the 'Airport' in the Taxi configuration is empty or if it's equal to the departure airport on the Flight Specification"));
            // Same null folding as the airport rule, applied to DepartureRunway. Both boolean
            // flags are true here, while the airport rule passes false for the first one.
            andRules.AddRule(new StringPropertyEqualsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DepartureRunway is null ? null : string.IsNullOrEmpty(flightSpec.DepartureRunway.Identifier) ? null : flightSpec.DepartureRunway.Identifier,
                taxi => taxi.RunwayId,
                EmptyAction.TrueOnEitherEmpty,
                true,
                true,
                "Returns true if the 'Runway' in the Taxi configuration is empty or if it's equal to the departure runway on the Flight Specification"));
            
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DepartureTime, 
                taxi => taxi.FromDate,
                CompareRequirement.BiggerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'From Date' in the Taxi configuration is empty or if it's bigger than or equal to the departure time on the Flight Specification"));
            // The extra day makes the upper bound reach the end of the last calendar day. For
            // example, a ToDate at midnight of day D becomes midnight of D+1, so a departure at
            // 14:30 on D is still within range. A null ToDate stays null and is treated as empty.
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                // Add 1 day to ToDate to include the last day. Otherwise only hours outside the route's active dates will be considered
                flightSpec => flightSpec.DepartureTime, 
                taxi => taxi.ToDate.HasValue ? taxi.ToDate.Value.AddDays(1) : taxi.ToDate,
                CompareRequirement.SmallerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'To Date' in the Taxi configuration is empty or if it's smaller than or equal to the departure time on the Flight Specification"));

            // Only the time of day of DepartureTime is used, so FromTime and ToTime form a daily
            // window that is checked separately from the FromDate/ToDate span. A 07:15 departure
            // meets the same time bounds on any date.
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DepartureTime.TimeOfDay, 
                taxi => taxi.FromTime,
                CompareRequirement.BiggerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'From Time' in the Taxi configuration is empty or if it's bigger than or equal to the time-part of the departure time on the Flight Specification"));
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DepartureTime.TimeOfDay, 
                taxi => taxi.ToTime,
                CompareRequirement.SmallerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'To Time' in the Taxi configuration is empty or if it's smaller than or equal to the time-part of the departure time on the Flight Specification"));

            // Only the taxi side is read: the rule selects on ActiveTakeoff with the value true.
            // The destination matcher selects on ActiveLanding instead.
            andRules.AddRule(new SimplePropertySelectionRule<EFlightSpecification, ETaxi>(taxi => taxi.ActiveTakeoff, true, EmptyAction.TrueOnEitherEmpty));
            // Rule is assigned once, after the last rule has been added, so the full chain is in
            // place before any matching.
            Rule = andRules;
        }

        /// <summary>
        /// Passes the flight specification straight to the inherited GetMatches and returns its
        /// result as IETaxi items.
        /// </summary>
        public IEnumerable<IETaxi> GetTaxiItems(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
