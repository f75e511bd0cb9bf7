/*
 * Filters a set of adequate airport configurations down to those that fit a given flight
 * specification. The constructor passes the configurations to the ASMatcher base. It then builds
 * one AndRuleChain of rules, each comparing a value read from the flight specification with a
 * value read from an airport entry, and stores the chain in Rule. GetATCCallsigns runs the
 * matching through the base GetMatches. Every rule uses EmptyAction.TrueOnEitherEmpty, so, per the
 * rule descriptions, an unset configuration field does not exclude an entry.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport
{
    /// <summary>
    /// Represents a "rule engine" used to determined
    /// which adequate airports are available for a specific flight specification.
    /// </summary>
    public class EAdequateAirportMatcher : ASMatcher< EFlightSpecification, EAdequateAirport >
    {
        /// <summary>
        /// The configurations go to the base first. Rule is assigned only at the end, after every
        /// rule has been added to the chain.
        /// </summary>
        public EAdequateAirportMatcher( IEnumerable< EAdequateAirport > adequateAirports ) : base( adequateAirports )
        {
            // Each rule added below joins this single AND chain, so each new rule can only narrow
            // the set of matching entries.
            var aOuter = new AndRuleChain< EFlightSpecification, EAdequateAirport >();

            // simple properties
            aOuter.AddRule( 
                new SimplePropertySelectionRule< EFlightSpecification, EAdequateAirport >( 
                    aAdequateAirport => aAdequateAirport.Active, 
                    true,
                    EmptyAction.TrueOnEitherEmpty ) 
                );
            
            // Uses the day of week of the departure DateTime. For example, a Monday departure
            // passes only entries whose Weekdays contain Monday or are empty.
            aOuter.AddRule(
                new SearchSequenceContainsRule< EFlightSpecification, EAdequateAirport >(
                    flightSpec => flightSpec.DepartureTime.DayOfWeek,
                    aAdequateAirport => aAdequateAirport.Weekdays,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Weekdays' in the Adequate Airports configuration is empty or if it matches the day of week of the departure time on the Flight Specification"
                    )
                );

            // We cannot assume that the departure time of the flight spec is nullable,
            // so when we're dealing with nullable C# types we have to do some additional
            // consideration
            Expression< Func< EFlightSpecification, object > > fromDateExpression = flightSpec => ( DateTime? )flightSpec.DepartureTime;

            // FromDate is compared with the full departure DateTime, including its time of day,
            // and ToDate with the departure date. The time comparisons share this expression so
            // they use the same nullable, boxed value.
            aOuter.AddRule(
                new PropertyCompareRule< EFlightSpecification, EAdequateAirport >(
                    fromDateExpression,
                    aAdequateAirport => aAdequateAirport.FromDate,
                    CompareRequirement.BiggerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'From date' in the Adequate Airports configuration is empty or if it's before or equal to the departure time on the Flight Specification"
                    )
                );

            // Only the departure date is compared here. For example, if ToDate is midnight of day
            // D and the departure is at 15:00 on day D, the departure date is midnight of day D,
            // which is equal to ToDate, so the rule passes.
            aOuter.AddRule(
                new PropertyCompareRule< EFlightSpecification, EAdequateAirport >(
                    flightSpec => ( DateTime? )flightSpec.DepartureTime.Date,
                    aAdequateAirport => aAdequateAirport.ToDate,
                    CompareRequirement.SmallerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'To date' in the Adequate Airports configuration is empty or if it's after or equal to the departure time on the Flight Specification"
                    )
                );

            // Turns the time-of-day FromTime into a nullable DateTime on today's date so it can be
            // compared with the boxed departure value. An unset FromTime yields null, which counts
            // as empty under TrueOnEitherEmpty. For example, a FromTime of 06:30 becomes today at
            // 06:30.
            Expression< Func< EAdequateAirport, object > > fromTimeExpression1 = 
                aAdequateAirport => aAdequateAirport.FromTime == default( TimeSpan? ) ? default( DateTime? ) : DateTime.Today.Add( (TimeSpan)aAdequateAirport.FromTime );

            // Reuses fromDateExpression, so the full departure DateTime, date included, is
            // compared against today's date at FromTime.
            aOuter.AddRule(
                new PropertyCompareRule< EFlightSpecification, EAdequateAirport >(
                    fromDateExpression,
                    fromTimeExpression1,
                    CompareRequirement.BiggerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'From time' in the Adequate Airports configuration is empty or if it's before or equal to the departure time on the Flight Specification"
                    )
                );

            // ToTime is built the same way, except when both times are set and ToTime falls before
            // FromTime. In that case the window is treated as crossing midnight and a day is
            // added. For example, FromTime 22:00 and ToTime 02:00 give today at 02:00, which is
            // earlier than today at 22:00, so the bound becomes tomorrow at 02:00. When FromTime
            // is unset, no shift is applied.
            aOuter.AddRule(
                new PropertyCompareRule< EFlightSpecification, EAdequateAirport >(
                    fromDateExpression,
                    aAdequateAirport => aAdequateAirport.ToTime == default( TimeSpan? ) ? default( DateTime? ) :
                                                aAdequateAirport.FromTime == default( TimeSpan? ) ? DateTime.Today.Add( (TimeSpan)aAdequateAirport.ToTime ) :
                                                DateTime.Today.Add( (TimeSpan)aAdequateAirport.ToTime ) < DateTime.Today.Add( (TimeSpan)aAdequateAirport.FromTime ) ? 
                                                                DateTime.Today.Add( (TimeSpan)aAdequateAirport.ToTime ).AddDays( 1 ) : DateTime.Today.Add( (TimeSpan)aAdequateAirport.ToTime ),
                    CompareRequirement.SmallerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'To time' in the Adequate Airports configuration is empty or if it's after or equal to the departure time on the Flight Specification"
                    )
                );

            // Passes when the type of aircraft in the aircraft's ATC info is contained in the
            // entry's TypeOfAircrafts.
            aOuter.AddRule(
                new SearchSequenceContainsRule< EFlightSpecification, EAdequateAirport >(
                    aFlightSpec => aFlightSpec.Aircraft.ATCInfo.TypeOfAircraft,
                    aAdequateAirport => aAdequateAirport.TypeOfAircrafts,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Type of Aircraft' in the Adequate Airports configuration is empty or if it's equal to the Type of Aircraft on the Flight Specification"
                    )
                );

            // Checks the flight's destination airport identifier against the entry's
            // DestinationAirportIdentifiers.
            aOuter.AddRule( 
                new SearchSequenceContainsRule< EFlightSpecification, EAdequateAirport >(
                    aFlightSpec => aFlightSpec.DestinationAirport.Identifier,
                    aAdequateAirport => aAdequateAirport.DestinationAirportIdentifiers,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Destination airport' in the Adequate Airports configuration is empty or if it's equal to the departure airport on the Flight Specification"
                    )
                );

            // Checks the flight's departure airport identifier against the entry's
            // DepartureAirportIdentifiers.
            aOuter.AddRule(
                new SearchSequenceContainsRule< EFlightSpecification, EAdequateAirport >(
                    aFlightSpec => aFlightSpec.DepartureAirport.Identifier,
                    aAdequateAirport => aAdequateAirport.DepartureAirportIdentifiers,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Departure airport' in the Adequate Airports configuration is empty or if it's equal to the departure airport on the Flight Specification"
                    )
                );

            // Installs the completed chain as the rule the base matcher evaluates.
            Rule = aOuter;
        }

        /// <summary>
        /// Yields the EAdequateAirport entries that the rule chain accepts for flightSpec.
        /// </summary>
        public IEnumerable< EAdequateAirport > GetATCCallsigns( EFlightSpecification flightSpec )
        {
            return GetMatches( flightSpec );
        }
    } // class
} // namespace
