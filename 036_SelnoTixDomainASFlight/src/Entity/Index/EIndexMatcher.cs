/*
 * Selects the index entries that apply to a flight specification. The constructor chains two
 * contains-rules, aircraft type and tail number, into an AndRuleChain set as the base's Rule.
 * GetIndexes returns the base's GetMatches for the flight.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.Index
{
    public class EIndexMatcher : ASMatcher<EFlightSpecification, EIndex>
    {
        public EIndexMatcher(IEnumerable<EIndex> searchObjects) : base(searchObjects)
        {
            var andRuleChain = new AndRuleChain<EFlightSpecification, EIndex>();
            // Looks for the flight's ATC type-of-aircraft value in the entry's TypeOfAircrafts. By
            // the description, an empty list matches any type.
            andRuleChain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EIndex>(
                    flightSpec => flightSpec.Aircraft.ATCInfo.TypeOfAircraft,
                    e => e.TypeOfAircrafts,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Aircraft' in the Aircraft configuration is empty or if it's equal to the Aircraft on the Flight Specification"));

            // Matches the aircraft's tail number against the entry's TailNumber. By the
            // description, an empty value on the entry matches any tail.
            andRuleChain.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EIndex>(
                    flightSpec => flightSpec.Aircraft.TailNumber,
                    Email => Email.TailNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Tail number' in the Email configuration is empty or if it's equal to the tail number on the Flight Specification"));

            Rule = andRuleChain;
        }

        public IEnumerable<EIndex> GetIndexes(EFlightSpecification flightSpec)
        {
            return GetMatches(flightSpec);
        }
    }
}
