/*
 * Selects the configured emails that apply to a flight specification. The constructor gives the
 * candidate emails to the ASMatcher base and builds one AND chain of seven rules, each comparing a
 * flight field with an email field. GetEmails then asks the base for the emails that the chain
 * accepts. Every rule is built with TrueOnEitherEmpty, so a blank email field acts as a wildcard.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Email
{
    public class EEmailMatcher : ASMatcher<EFlightSpecification, EEmail>
    {
        public EEmailMatcher(IEnumerable<EEmail> searchObjects)
            : base(searchObjects)
        {
            // All seven rules go into this one chain, which becomes the matcher's Rule only once
            // it is complete.
            var flightSpecMatches = new AndRuleChain<EFlightSpecification, EEmail>();
            // Tail number is checked as a search-sequence containment, not a plain string
            // equality.
            flightSpecMatches.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.Aircraft.TailNumber,
                    Email => Email.TailNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Tail number' in the Email configuration is empty or if it's equal to the tail number on the Flight Specification")
            );
            // The two booleans are positional options of StringPropertyEqualsRule, and the same
            // pair is used for the flight number and both airports, so changing one should be
            // weighed against the others.
            flightSpecMatches.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.FLTNumber,
                    Email => Email.FlightNumber,
                    EmptyAction.TrueOnEitherEmpty,
                    false,
                    true,
                    "Returns true if the 'Flight Number' in the Email configuration is empty or if it's equal to the flight number on the Flight Specification")
            );
            flightSpecMatches.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.DepartureAirport.Identifier,
                    Email => Email.DepartureAirportIdentifier,
                    EmptyAction.TrueOnEitherEmpty,
                    false,
                    true,
                    "Returns true if the 'Departure Airport' in the Email configuration is empty or if it's equal to the departure airport on the Flight Specification")
            );
            flightSpecMatches.AddRule(
                new StringPropertyEqualsRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.DestinationAirport.Identifier,
                    Email => Email.DestinationAirportIdentifier,
                    EmptyAction.TrueOnEitherEmpty,
                    false,
                    true,
                    "Returns true if the 'Destination Airport' in the Email configuration is empty or if it's equal to the destination airport on the Flight Specification")
            );
            // Weekdays is searched for the departure DayOfWeek; a Monday departure matches an
            // email whose Weekdays include Monday, or one with none set.
            flightSpecMatches.AddRule(
                new SearchSequenceContainsRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.DepartureTime.DayOfWeek,
                    Email => Email.Weekdays,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'Weekdays' in the Email configuration is empty or if it matches the day of week of the departure time on the Flight Specification")
            );
            // FromTime and the next rule's ToTime together form an inclusive window on the
            // departure time; an email with only one of them set is bounded on that side alone.
            flightSpecMatches.AddRule(
                new PropertyCompareRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.DepartureTime,
                    Email => Email.FromTime,
                    CompareRequirement.BiggerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'From time' in the Email configuration is empty or if it's before or equal to the departure time on the Flight Specification")
            );
            // For example, with FromTime before and ToTime after the departure, both rules pass; a
            // departure later than ToTime fails this rule, and the whole chain fails with it.
            flightSpecMatches.AddRule(
                new PropertyCompareRule<EFlightSpecification, EEmail>(
                    flightSpec => flightSpec.DepartureTime,
                    Email => Email.ToTime,
                    CompareRequirement.SmallerThanOrEqual,
                    EmptyAction.TrueOnEitherEmpty,
                    "Returns true if the 'To Time' in the Email configuration is empty or if it's after or equal to the departure time on the Flight Specification")
            );
            // Assigned after every rule is added, so the matcher applies the complete chain.
            this.Rule = flightSpecMatches;
        }

        public IEnumerable<IEEmail> GetEmails(EFlightSpecification flightSpec)
        {
            // Returns those emails given to the constructor that the chain accepts for this flight
            // spec, typed as IEEmail.
            return this.GetMatches(flightSpec);
        }
    }
}
