/*
 * Picks the SID/STAR availability entries that apply to a flight specification. The constructor
 * passes the candidate entries to the ASMatcher base and assigns one nested rule chain to Rule.
 * GetSIDSTARAvailability then calls the inherited GetMatches.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSIDSTARAvailability
{
    public class ESIDSTARAvailabilityMatcher : ASMatcher<EFlightSpecification, ESIDSTARAvailability>
    {
        public ESIDSTARAvailabilityMatcher(IEnumerable<ESIDSTARAvailability>
            availability) : base(availability)
        {
            // Top-level AND: an entry matches only if its TypeOfAircraft equals the
            // specification's Aircraft and the airport OR-chain below also holds.
            var res = new AndRuleChain<EFlightSpecification, ESIDSTARAvailability>();
            res.AddRule(new PropertyEqualsRule<EFlightSpecification, ESIDSTARAvailability>(
                flightSpec => flightSpec.Aircraft, a => a.TypeOfAircraft,
                EmptyAction.FalseOnEitherEmpty | EmptyAction.FalseOnEitherEmpty, 
                "Returns true if the 'TOA (Type Of Aircraft)' in the SID/STAR Availability configuration is empty or if it's equal to the Aircraft type on the Flight Specification"));

            // Either airport rule is enough, so one entry matches both flights leaving its Airport
            // and flights arriving there; airport identifiers are compared, not airport objects.
            var orChain = new OrRuleChain<EFlightSpecification, ESIDSTARAvailability>();
            orChain.AddRule(new PropertyEqualsRule<EFlightSpecification, ESIDSTARAvailability>(
                flightSpec => flightSpec.DepartureAirport.Identifier, rmk => rmk.Airport.Identifier,
                EmptyAction.FalseOnEitherEmpty | EmptyAction.FalseOnEitherEmpty, 
                "Returns true if the 'Airport' in the ATC remarks configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            orChain.AddRule(new PropertyEqualsRule<EFlightSpecification, ESIDSTARAvailability>(
                flightSpec => flightSpec.DestinationAirport.Identifier, rmk => rmk.Airport.Identifier,
                EmptyAction.FalseOnEitherEmpty | EmptyAction.FalseOnEitherEmpty, 
                "Returns true if the 'Airport' in the ATC remarks configuration is empty or if it's equal to the destination airport on the Flight Specification"));
            
            res.AddRule (orChain);

            // Rule is assigned only after both chains are filled, so it never holds a partial
            // chain.
            Rule = res;
        }

        public IEnumerable<ESIDSTARAvailability> GetSIDSTARAvailability(
            EFlightSpecification flightSpec
        )
        {
            return GetMatches(flightSpec);
        }
    }
}
