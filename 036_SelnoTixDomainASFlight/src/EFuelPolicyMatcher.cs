/*
 * Builds one rule chain from six rules in the constructor and hands it to the ASMatcher base as
 * its Rule, so every later match runs against that same chain. GetFuelPolicyFor asks the base for
 * the rows that fit a flight, takes the first one and turns it into an EFuelPolicy. FillData runs
 * that lookup and writes the result onto the flight. The matcher keeps no state besides the rows
 * and the chain.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling;
using SelnoTix.Domain.ASFlight.Entity.Rules;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Picks the standard fuel policy (stdfuel.csv rows) that fits a flight: aircraft, tail number,
    /// flight number, departure and destination airport and weekday, each matching when the row
    /// leaves it empty. As a filler it sets the first matching policy on the flight.
    /// </summary>
    public class EFuelPolicyMatcher : ASMatcher<EFlightSpecification, EFuelPolicySpecification>, IEFuelPolicyMatcher, IFlightDataFiller
    {
        public EFuelPolicyMatcher(IEnumerable<EFuelPolicySpecification> specifications) : base(specifications)
        {
            // The rules are added to one chain, and each rule's text states when it passes; an
            // empty field on a row lets that rule pass for any flight.
            var chain = new AndRuleChain<EFlightSpecification, EFuelPolicySpecification>();
            chain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.Aircraft, policy => policy.Aircrafts, EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Aircraft' of the standard fuel policy is empty or contains the aircraft of the flight"));
            // A flight without an aircraft gives an empty tail number instead of failing on a null
            // access, and the empty value then falls under TrueOnEitherEmpty.
            chain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.Aircraft == null ? string.Empty : flightSpec.Aircraft.TailNumber, policy => policy.TailNumber,
                EmptyAction.TrueOnEitherEmpty, true, true,
                "Returns true if the 'Tail number' of the standard fuel policy is empty or equal to the tail number of the flight"));
            chain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.FLTNumber, policy => policy.FlightNumber, EmptyAction.TrueOnEitherEmpty, true, true,
                "Returns true if the 'Flight number' of the standard fuel policy is empty or equal to the flight number of the flight"));
            chain.AddRule(new AirportEqualsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.DepartureAirport, policy => policy.DepAirport, EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Departure airport' of the standard fuel policy is empty or equal to the departure airport of the flight"));
            chain.AddRule(new AirportEqualsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.DestinationAirport, policy => policy.DestAirport, EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Destination airport' of the standard fuel policy is empty or equal to the destination airport of the flight"));
            // The flight's departure weekday is looked up in the row's WeekDays list; a row that
            // lists no days fits every day.
            chain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EFuelPolicySpecification>(
                flightSpec => flightSpec.DepartureTime.DayOfWeek, policy => policy.WeekDays, EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Weekdays' of the standard fuel policy are empty or contain the day of departure"));
            // The base matcher reads Rule when GetMatches runs, so the chain has to be complete
            // before it is set here.
            Rule = chain;
        }

        /// <summary>
        /// The accessors are empty, so handlers added here are dropped and this filler never
        /// reports a load error.
        /// </summary>
        public event FillerDataLoadingErrorHandler DataLoadError { add { } remove { } }

        public FillerFunctionTypes FillerFunctionType => FillerFunctionTypes.None;

        /// <summary>
        /// The policy of the first matching row, its masses in the aircraft's weight unit; null when no row matches.
        /// </summary>
        public EFuelPolicy GetFuelPolicyFor(IEFlightSpecification flightSpec)
        {
            // Only an EFlightSpecification can be matched; any other implementation, or null,
            // gives null without running the rules.
            var spec = flightSpec as EFlightSpecification;
            EFuelPolicySpecification match = spec == null ? null : GetMatches(spec).FirstOrDefault();
            if (match == null)
            {
                return null;
            }
            // The mass unit falls back to pounds when the aircraft, its type or the type's weight
            // unit is null; for example, a Value of 5000 on a flight with no aircraft becomes 5000
            // lb.
            IMassUnit unit = spec.Aircraft?.Type?.WeightUnit ?? new Pound();
            return EFuelPolicyFactory.CreateFuelPolicy(match.PolicyType, ASMass.Create(match.Value, unit), ASMass.Create(match.CompanyFuel, unit),
                match.NextLegFuelPolicy, null, match.MinimumGainloss, match.Comment, match.ValueTime);
        }

        public void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            // For a flight that is not an EFlightSpecification the policy is null, so the cast
            // below is never reached; when no row matches, the existing FuelPolicy is left as it
            // was.
            EFuelPolicy policy = GetFuelPolicyFor(flightSpec);
            if (policy != null)
            {
                ((EFlightSpecification)flightSpec).FuelPolicy = policy;
            }
        }
    }
}
