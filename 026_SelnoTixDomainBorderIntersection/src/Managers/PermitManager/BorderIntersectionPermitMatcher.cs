/*
 * Picks the border intersection permits that apply to a flight. The constructor hands the permit
 * list to the ASMatcher base and builds one chain of six rules. Each rule pairs a flight
 * specification value with a permit value: flight number, aircraft type ICAO id, STS status
 * values, departure time against the from bound and against the to bound, and departure weekday.
 * The chain is stored in Rule, and GetPermits passes the specification on to the base GetMatches.
 * None of the rules reads the permit's country codes, entry or exit point, or ATC route.
 */
using System;
using SelnoTix.Utilities.ASRuleEngine;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.BorderIntersection.Entity;
using System.Linq;
using System.Linq.Expressions;
using SelnoTix.Domain.BorderIntersection.Extensions;

namespace SelnoTix.Domain.BorderIntersection.Managers.PermitManager
{
    public class BorderIntersectionPermitMatcher : ASMatcher<EFlightSpecification, IBorderIntersectionPermit>
    {
        public BorderIntersectionPermitMatcher(IEnumerable<IBorderIntersectionPermit> permits) : base(permits)
        {
            // Every rule uses EmptyAction.TrueOnSearchEmpty, so a permit criterion left empty never excludes a
            // flight; a permit with all criteria empty matches every flight.
            var AndChain = new AndRuleChain<EFlightSpecification, IBorderIntersectionPermit>();
            AndChain.AddRule(
                            new SearchSequenceContainsRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.FLTNumber),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.FltNumbers), EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'Flight number' in the Permit configuration is empty or if it's equal to the flight number in the Flight Specification"));
            AndChain.AddRule(
                            new SearchSequenceContainsRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.AircraftType.ICAOId),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.AirCraftTypes.Select(type => type.ICAOId)), EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'TOA' in the Permit configuration is empty or if it's equal to the Aircraft type in the Flight Specification"));
            AndChain.AddRule(
                            new SequenceMatchRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.ATCItem18.GetSTSValues()),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.STS), EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'STS' values in the Permit configuration is empty or if all values are contained in the Item18 STS list in the Flight Specification"));
            AndChain.AddRule(
                            new PropertyCompareRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.DepartureTime),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.DepartureFromDateTime), CompareRequirement.BiggerThanOrEqual, EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'From Date' in the Permit configuration is empty or if it's before or equal to the departure time on the Flight Specification"));
            AndChain.AddRule(
                            new PropertyCompareRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.DepartureTime),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.DepartureToDateTime), CompareRequirement.SmallerThanOrEqual, EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'To Date' in the Permit configuration is empty or if it's after or equal to the departure time on the Flight Specification"));
            AndChain.AddRule(
                            new SearchSequenceContainsRule<EFlightSpecification, IBorderIntersectionPermit>(
                                        (Expression<Func<EFlightSpecification, object>>)(spec => spec.DepartureTime.DayOfWeek),
                                        (Expression<Func<IBorderIntersectionPermit, object>>)(search => search.Weekdays), EmptyAction.TrueOnSearchEmpty,
                                        "Returns true if the 'Weekdays' in the Permit configuration is empty or if it matches the day of week of the departure time on the Flight Specification"));
            
            Rule = AndChain;
        }

        public IEnumerable<IBorderIntersectionPermit> GetPermits(EFlightSpecification spec)
        {
            return base.GetMatches(spec);
        }
    }
}
