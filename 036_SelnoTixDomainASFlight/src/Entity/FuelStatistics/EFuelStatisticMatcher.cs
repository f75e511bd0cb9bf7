/*
 * Picks the fuel statistics that apply to a flight specification, in the same way as the fuel
 * price matcher. Candidates go to the ASMatcher base, and the constructor puts three rules
 * (aircraft type, departure airport, destination airport) into an AndRuleChain assigned to Rule.
 * GetFuelStatistics returns the base's GetMatches. Each rule uses TrueOnEitherEmpty, so by the
 * descriptions an empty field on the statistic matches any flight. The matcher works on the
 * IEFuelStatistic interface rather than the concrete class, so any implementation can be matched.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.FuelStatistics
{
    public class EFuelStatisticMatcher : ASMatcher<EFlightSpecification, IEFuelStatistic>
    {
        public EFuelStatisticMatcher(IEnumerable<IEFuelStatistic> searchObjects) : base(searchObjects)
        {
            var andRuleChain = new AndRuleChain<EFlightSpecification, IEFuelStatistic>();
            // Searches the statistic's TypeOfAircraft sequence for the flight spec's whole
            // Aircraft value, not for a type code string as the index matcher does.
            andRuleChain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, IEFuelStatistic>(
                    flightSpec => flightSpec.Aircraft,
                    fuelStatistic => fuelStatistic.TypeOfAircraft,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Type Of Aircraft' in the fuel statistic configuration is empty or if it's equal to the aircraft type on the Flight Specification"));
          
            // The departure airport identifier is compared case-sensitively with the statistic's
            // departure ICAO code, with whitespace removal on.
            andRuleChain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, IEFuelStatistic>(
                    flightSpec => flightSpec.DepartureAirport.Identifier,
                    fuelStatistic => fuelStatistic.DepartureAirportIcaoCode,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: false,
                    removeWhiteSpace: true,
                    description: "Returns true if the 'Departure Airport' in the fuel statistic configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            // Same comparison as the departure rule, applied to the destination airport and the
            // statistic's destination ICAO code.
            andRuleChain.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, IEFuelStatistic>(
                    flightSpec => flightSpec.DestinationAirport.Identifier,
                    fuelStatistic => fuelStatistic.DestinationAirportIcaoCode,
                    EmptyAction.TrueOnEitherEmpty,
                    ignoreCase: false,
                    removeWhiteSpace: true,
                    description: "Returns true if the 'Destination Airport' in the fuel statistic configuration is empty or if it's equal to the destination airport on the Flight Specification"));

            Rule = andRuleChain;
        }

        public IEnumerable<IEFuelStatistic> GetFuelStatistics(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
