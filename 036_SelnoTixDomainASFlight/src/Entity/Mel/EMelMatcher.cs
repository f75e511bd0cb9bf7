/*
 * Selects, from the MEL records given at construction, those that apply to a flight specification.
 * The constructor builds an AND chain of three rules comparing aircraft type, flight number and
 * tail number, and assigns it to the inherited Rule. GetMels only forwards to GetMatches, so all
 * filtering lives in that chain.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelMatcher : ASMatcher<EFlightSpecification, IEMel>
    {                
        public EMelMatcher(IEnumerable<IEMel> searchObjects) : base(searchObjects)
        {                                    
            AndRuleChain<EFlightSpecification, IEMel> andRuleChain = new AndRuleChain<EFlightSpecification, IEMel>();

            // Pairs the single ICAO type id of the specification's aircraft with the record's list
            // of types; every rule here is built with EmptyAction.TrueOnEitherEmpty.
            andRuleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, IEMel>(
                flightSpec => flightSpec.Aircraft.Type.ICAOId,
                mel => mel.TypeOfAircraftIcao,
                EmptyAction.TrueOnEitherEmpty,               
                "Returns true if the 'Type Of Aircraft' in the Mel configuration is empty or if it's equal to the aircraft type on the Flight Specification"
            ));

            andRuleChain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, IEMel>(
                flightSpec => flightSpec.FLTNumber,
                mel => mel.FlightNumber,
                EmptyAction.TrueOnEitherEmpty,
                false,
                true,             
                "Returns true if the 'Flight Number' in the Mel configuration is empty or if it's equal to the flight number on the Flight Specification"
            ));

            // Same shape as the type rule, matching the aircraft's tail number against the
            // record's tail number list.
            andRuleChain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, IEMel>(
                flightSpec => flightSpec.Aircraft.TailNumber,
                mel => mel.TailNumber,
                EmptyAction.TrueOnEitherEmpty,                
                "Returns true if the 'Tail number' in the Mel configuration is empty or if it's equal to the tail number on the Flight Specification"
            ));

            // GetMels relies on this chain being in Rule, so the three rules above take effect
            // only once it is assigned here.
            this.Rule = andRuleChain;
        }

        public IEnumerable<IEMel> GetMels(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
