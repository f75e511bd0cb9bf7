/*
 * Selects fuel rules for a flight. The constructor hands the candidate rules to the ASMatcher base
 * and builds one AND chain of eight criteria. GetFuelRules passes a flight specification to the
 * base GetMatches, which applies that chain. Each criterion pairs a selector on the flight
 * specification with a selector on the fuel rule: aircraft types and tail numbers are checked for
 * containment, the flight number and airports for string equality, and the two Not fields for
 * inequality. The chain is built once per matcher, so changing the criteria means changing this
 * constructor.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using System.Collections.Generic;
using SelnoTix.Utilities.ASRuleEngine;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightFuelRules
{
    /// <summary>
    /// Finds the fuel rules that match the Flight Specification passed in to the GetFuelRules method.
    /// </summary>
    public class EFuelRuleMatcher : ASMatcher<EFlightSpecification, EFuelRule>
    {
        /// <summary>
        /// All rules must pass (AND). Each criterion with EmptyAction.TrueOnEitherEmpty accepts a rule whose
        /// field is empty.
        /// </summary>
        public EFuelRuleMatcher(IEnumerable<EFuelRule> searchObjects) : base(searchObjects)
        {
            // A rule is returned only if it passes every criterion added to this chain. The
            // airport selectors map a missing departure or destination airport to string.Empty, so
            // a specification without an airport gives an empty identifier instead of throwing.
            // For example, take a rule with an empty DepartureAirportIdentifier and
            // NotDepartureAirportIdentifier set to "AAAA". Going by the rule descriptions, it
            // passes the fifth criterion for any departure and fails only the Not criterion when
            // the flight departs from "AAAA".
            AndRuleChain<EFlightSpecification, EFuelRule> chain = new AndRuleChain<EFlightSpecification, EFuelRule>();

            // First rule
            chain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.Aircraft,
                    fuelRule => fuelRule.TypeOfAircraft, 
                    EmptyAction.TrueOnEitherEmpty, 
                    "Returns true if the 'Type Of Aircraft' in the FuelRules configuration is empty or if it's equal to the aircraft type on the Flight Specification"
                )
            );

            // Second rule
            chain.AddRule(
                new SimplePropertySelectionRule<EFlightSpecification, EFuelRule>
                (
                    fuelRule => fuelRule.TypeOfAircraft == null, 
                    false, 
                    EmptyAction.TrueOnEitherEmpty
                )
            );

            // Third rule
            chain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.FLTNumber,
                    fuelRule => fuelRule.FlightNumber, 
                    EmptyAction.TrueOnEitherEmpty, 
                    false, 
                    true,
                    "Returns true if the 'Flight Number' in the FuelRules configuration is empty or if it's equal to the flight number on the Flight Specification"
                )
            );

            // Fourth rule
            chain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.Aircraft.TailNumber,
                    fuelRule => fuelRule.TailNumber, 
                    EmptyAction.TrueOnEitherEmpty, 
                    "Returns true if the 'Tail number' in the FuelRules configuration is empty or if it's equal to the tail number on the Flight Specification"
                )
            );

            // Fifth rule
            chain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.DepartureAirport == null ? string.Empty : flightSpec.DepartureAirport.Identifier,
                    fuelRule => fuelRule.DepartureAirportIdentifier, 
                    EmptyAction.TrueOnEitherEmpty, 
                    false, 
                    true,
                    "Returns true if the 'Departure Airport' in the FuelRules configuration is empty or if it's equal to the departure airport on the Flight Specification"
                )
            );

            // Sixth rule
            chain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.DestinationAirport == null ? string.Empty : flightSpec.DestinationAirport.Identifier,
                    fuelRule => fuelRule.DestinationAirportIdentifier, 
                    EmptyAction.TrueOnEitherEmpty, 
                    false, 
                    true,
                    "Returns true if the 'Destination Airport' in the FuelRules configuration is empty or if it's equal to the destination airport on the Flight Specification"
                )
            );

            // Not departure airport
            chain.AddRule(
                new StringPropertyNotEqualsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.DepartureAirport == null ? string.Empty : flightSpec.DepartureAirport.Identifier,
                    fuelRule => fuelRule.NotDepartureAirportIdentifier, 
                    EmptyAction.TrueOnEitherEmpty, 
                    false, 
                    true,
                    "Returns true if the 'Departure Airport' in the FuelRules configuration is empty or if it's NOT equal to the departure airport on the Flight Specification"
                )
            );

            // Not destination airport
            chain.AddRule(
                new StringPropertyNotEqualsRule<EFlightSpecification, EFuelRule>
                (
                    flightSpec => flightSpec.DestinationAirport == null ? string.Empty : flightSpec.DestinationAirport.Identifier,
                    fuelRule => fuelRule.NotDestinationAirportIcaoCode, 
                    EmptyAction.TrueOnEitherEmpty, 
                    false, 
                    true,
                    "Returns true if the 'Destination Airport' in the FuelRules configuration is empty or if it's NOT equal to the destination airport on the Flight Specification"
                )
            );

            // Stores the finished chain in the inherited Rule, which is the criterion the base
            // matcher applies when GetFuelRules asks it for matches.
            Rule = chain;
        }

        #region Methods
        
        /// <summary>
        /// Gets all available Fuel rules set in the configuration file that matches the Flight Specification
        /// that is passed in.
        /// </summary>
        /// <param name="flightSpec">The Flight Specification to use to match EFuelRules agains.</param>
        /// <returns>All available EFuelRules that matches the Flight Specification.</returns>
        public IEnumerable<IEFuelRule> GetFuelRules(EFlightSpecification flightSpec)
        {
            // Returns the rules from the collection given to the constructor that pass the chain
            // for flightSpec, typed as IEFuelRule. Several rules can match one flight. Nothing
            // here picks one of them or orders them, so a caller that needs a single rule must
            // choose among the results.
            return base.GetMatches(flightSpec);
        }
        #endregion
    }
}
