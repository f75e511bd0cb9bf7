/*
 * Selects the taxi configurations that apply to a flight's arrival. It mirrors the departure
 * matcher rule for rule, but reads DestinationAirport, DestinationRunway and EstimatedArrivalTime
 * from the flight specification, and it selects taxis by ActiveLanding. The constructor passes the
 * taxi list to the base class, builds the rule chain and assigns it to Rule. GetTaxiItems then
 * passes a specification to the inherited GetMatches.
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
    public class EDestinationTaxiMatcher : ASMatcher<EFlightSpecification, ETaxi>
    {
        /// <summary>
        /// The taxi list goes to the base class first; no rule exists until Rule is set at the end
        /// of this constructor.
        /// </summary>
        public EDestinationTaxiMatcher(IEnumerable<ETaxi> taxiList) : base(taxiList)
        {            
            var andRules = new AndRuleChain<EFlightSpecification, ETaxi>();

            andRules.AddRule(new SearchSequenceContainsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.Aircraft,
                taxi => taxi.TypeOfAircraft, 
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'Type Of Aircraft' in the Taxi configuration is empty or if it's equal to the aircraft on the Flight Specification"));
            // A null DestinationAirport and a null or empty Identifier both become null, so an
            // empty string never reaches the comparison and is handled as empty.
            andRules.AddRule(new StringPropertyEqualsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DestinationAirport is null ? null : string.IsNullOrEmpty(flightSpec.DestinationAirport.Identifier) ? null : flightSpec.DestinationAirport.Identifier,
                taxi => taxi.AirportIdentifier,
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,
                $"Returns true if the 'Airport' in the Taxi configuration is empty or if it's equal to the destination airport on the Flight Specification"));
            // Same null folding for DestinationRunway. Both flags are true here, while the airport
            // rule passes false for the first one.
            andRules.AddRule(new StringPropertyEqualsRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.DestinationRunway is null ? null : string.IsNullOrEmpty(flightSpec.DestinationRunway.Identifier) ? null : flightSpec.DestinationRunway.Identifier,
                taxi => taxi.RunwayId,
                EmptyAction.TrueOnEitherEmpty,
                true,
                true,
                "Returns true if the 'Runway' in the Taxi configuration is empty or if it's equal to the destination runway on the Flight Specification"));
            
            // All four date and time rules use EstimatedArrivalTime, so a changed estimate can
            // change which taxis match.
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.EstimatedArrivalTime, 
                taxi => taxi.FromDate,
                CompareRequirement.BiggerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'From Date' in the Taxi configuration is empty or if it's bigger than or equal to the estimated arrival time on the Flight Specification"));
            // One day is added so the range covers the whole last day. For example, a ToDate at
            // midnight of day D becomes midnight of D+1, so an estimated arrival at 21:40 on D
            // still falls inside. A null ToDate stays null and counts as empty.
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                // Add 1 day to ToDate to include the last day. Otherwise only hours outside the route's active dates will be considered
                flightSpec => flightSpec.EstimatedArrivalTime, 
                taxi => taxi.ToDate.HasValue ? taxi.ToDate.Value.AddDays(1) : taxi.ToDate,
                CompareRequirement.SmallerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'To Date' in the Taxi configuration is empty or if it's smaller than or equal to the estimated arrival time on the Flight Specification"));

            // Only the time of day of the estimated arrival is compared, so FromTime and ToTime
            // act as a daily window that is independent of the date span. A 21:40 arrival is
            // checked the same way on any date.
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.EstimatedArrivalTime.TimeOfDay, 
                taxi => taxi.FromTime,
                CompareRequirement.BiggerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'From Time' in the Taxi configuration is empty or if it's bigger than or equal to the time-part of the estimated arrival time on the Flight Specification"));
            andRules.AddRule(new PropertyCompareRule<EFlightSpecification, ETaxi>(
                flightSpec => flightSpec.EstimatedArrivalTime.TimeOfDay, 
                taxi => taxi.ToTime,
                CompareRequirement.SmallerThanOrEqual,
                                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'To Time' in the Taxi configuration is empty or if it's smaller than or equal to the time-part of the estimated arrival time on the Flight Specification"));

            // Reads only the taxi side, selecting on ActiveLanding with the value true. This is
            // where arrival taxis differ from departure taxis, which use ActiveTakeoff.
            andRules.AddRule(new SimplePropertySelectionRule<EFlightSpecification, ETaxi>(taxi => taxi.ActiveLanding, true, EmptyAction.TrueOnEitherEmpty));
            // Set after the last rule has been added, so the full chain is in place before
            // GetTaxiItems is called.
            Rule = andRules;
        }

        /// <summary>
        /// Forwards the specification to the inherited GetMatches and returns the matches as IETaxi
        /// items.
        /// </summary>
        public IEnumerable<IETaxi> GetTaxiItems(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
