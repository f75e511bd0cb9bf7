/*
 * Selects the fuel prices that apply to a flight specification. The constructor passes the
 * candidate prices to the ASMatcher base, puts three rules (departure airport, destination
 * airport, flight number) into an AndRuleChain and sets it as Rule. GetFuelPrices then returns the
 * base's GetMatches for the flight. According to the rule descriptions, each rule uses
 * TrueOnEitherEmpty, so a blank field on the price side acts as a wildcard.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.FuelPrice
{
    public class EFuelPriceMatcher : ASMatcher<EFlightSpecification, EFuelPrice>
    {
        public EFuelPriceMatcher(IEnumerable<EFuelPrice> fuelPriceObjects) : base(fuelPriceObjects)
        {
            var andRuleChain = new AndRuleChain<EFlightSpecification, EFuelPrice>();
            // Compares the flight's departure airport identifier with the identifier of the
            // price's Airport.
            andRuleChain.AddRule(
                new PropertyEqualsRule<EFlightSpecification, EFuelPrice>(
                    flightSpec => flightSpec.DepartureAirport.Identifier,
                    price => price.Airport.Identifier,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Airport' in the FuelPrice configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            // Checks whether the price's DestinationAirportIdentifiers list contains the
            // identifier of the flight's destination airport.
            andRuleChain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EFuelPrice>(
                    flightSpec => flightSpec.DestinationAirport.Identifier,
                    price => price.DestinationAirportIdentifiers,
                    EmptyAction.TrueOnEitherEmpty,
                    description: "Returns true if the 'Destination airports' collection in the FuelPrice configuration is empty or if it contains the departure airport on the Flight Specification"));

            // Flight numbers are compared case-sensitively with whitespace removal on, so "ab123"
            // and "AB123" do not match.
            andRuleChain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EFuelPrice>(
                    flightSpec => flightSpec.FLTNumber,
                    price => price.FltNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: false,
                    removeWhiteSpace: true,
                    description: "Returns true if the 'Flight number' in the FuelPrice configuration is empty or if it's equal to the flight number on the Flight Specification"));
            
            // The chain reaches GetMatches through the base's Rule property.
            Rule = andRuleChain;
        }

        public IEnumerable<EFuelPrice> GetFuelPrices(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
