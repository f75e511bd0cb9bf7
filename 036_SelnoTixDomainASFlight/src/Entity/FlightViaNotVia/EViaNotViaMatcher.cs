/*
 * Finds the via/not-via entries that apply to a flight by matching its departure and destination
 * airport identifiers against each entry's airport lists; the via and not-via points play no part
 * here. The constructor builds the rules and sets Rule, and GetStandardViaNotVia passes a
 * specification to the inherited GetMatches.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightViaNotVia
{
    public class EViaNotViaMatcher : ASMatcher<EFlightSpecification, EViaNotVia>
    {
        public EViaNotViaMatcher(IEnumerable<EViaNotVia> availability)
            : base(availability)
        {
            var andRules = new AndRuleChain<EFlightSpecification, EViaNotVia>();

            // Unlike the taxi matchers, these selectors read DepartureAirport.Identifier and
            // DestinationAirport.Identifier without a null check. The flight specification
            // therefore needs both airports set when the rules are evaluated.
            andRules.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EViaNotVia>(
                flightSpec => flightSpec.DepartureAirport.Identifier,
                viaNotvia => viaNotvia.DepartureAirportIdentifiers, 
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'Airport' in the Via/NotVia is empty or if one of the listed airports is equal to the departure airport on the Flight Specification"));
            andRules.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EViaNotVia>(
                flightSpec => flightSpec.DestinationAirport.Identifier,
                viaNotvia => viaNotvia.DestinationAirportIdentifiers, 
                EmptyAction.TrueOnEitherEmpty,
                $"Returns true if the 'Airport' in the Via/NotVia is empty or if one of the listed airports is equal to the destination airport on the Flight Specification"));

            Rule = andRules;
        }

        public IEnumerable<EViaNotVia> GetStandardViaNotVia(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
