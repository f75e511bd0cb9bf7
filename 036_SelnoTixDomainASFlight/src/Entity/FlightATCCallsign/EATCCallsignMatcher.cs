/*
 * Picks the ATC callsign replacements that apply to a flight and works out the callsign to use.
 * The constructor builds five rules over a flight specification and a callsign configuration,
 * joins them in one AND rule chain and stores it in Rule. GetATCCallsigns hands a specification to
 * the inherited GetMatches, which uses that Rule. The static ReplaceATCCallsign then takes such a
 * result and produces the final callsign string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign
{
    /// <summary>
    /// Rule engine for the ATC callsign replacement configuration
    /// </summary>
    public class EATCCallsignMatcher : ASMatcher<ATCCallSignSpecification, EATCCallsign>
    {
        /// <summary>
        /// The rule engine for the ATC Callsign configurations
        /// </summary>
        /// <param name="callsigns">The ATC callsign configurations</param>
        public EATCCallsignMatcher(IEnumerable<EATCCallsign> callsigns): base(callsigns)
        {
            // The five rules share this one chain; it is assigned to Rule only after all of them
            // are added.
            AndRuleChain<ATCCallSignSpecification, EATCCallsign> andRuleChain = new AndRuleChain<ATCCallSignSpecification, EATCCallsign>();

            andRuleChain.AddRule(new StringPropertyEqualsRule<ATCCallSignSpecification, EATCCallsign>(
                flightSpec => flightSpec.FLTNumber,
                callsign => callsign.CommercialFlightNumber,
                EmptyAction.TrueOnEitherEmpty,
                true,
                true,
                "Returns true if the 'Commercial Flightnumber (Original callsign)' in the ATC Callsign configuration is empty or if it's equal to the flight number on the Flight Specification"));

            andRuleChain.AddRule(new PropertyEqualsRule<ATCCallSignSpecification, EATCCallsign>(
                flightSpec => flightSpec.DepartureAirportIdentifier,
                callsign => callsign.DepartureAirport.Identifier,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Departure airport' in the ATC Callsign configuration is empty or if it's equal to the departure airport on the Flight Specification"));

            // Matches when the weekday of the departure time is in Weekdays, e.g. Weekdays
            // {Monday, Friday} and a Friday departure.
            andRuleChain.AddRule(new SearchSequenceContainsRule<ATCCallSignSpecification, EATCCallsign>(
                flightSpec => flightSpec.DepartureTime.DayOfWeek,
                callsign => callsign.Weekdays,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'Weekdays' in the ATC Callsign configuration is empty or if it matches the day of week of the departure time on the Flight Specification"));

            // This rule and the next one form an inclusive window: FromTime 08:00 and ToTime 12:00
            // on the same day both match departures at exactly 08:00 and 12:00.
            andRuleChain.AddRule(new PropertyCompareRule<ATCCallSignSpecification, EATCCallsign>(
                flightSpec => flightSpec.DepartureTime,
                callsign => callsign.FromTime,
                CompareRequirement.SmallerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'From time' in the ATC Callsign configuration is empty or if it's before or equal to the departure time on the Flight Specification"));

            andRuleChain.AddRule(new PropertyCompareRule<ATCCallSignSpecification, EATCCallsign>(
                flightSpec => flightSpec.DepartureTime,
                callsign => callsign.ToTime,
                CompareRequirement.BiggerThanOrEqual,
                EmptyAction.TrueOnEitherEmpty,
                "Returns true if the 'To Time' in the ATC Callsign configuration is empty or if it's after or equal to the departure time on the Flight Specification"));

            Rule = andRuleChain;
        }

        /// <summary>
        /// Get the ATC callsign configuration for a filter
        /// </summary>
        /// <param name="flightSpec">The filter parameters</param>
        /// <returns>A list of ATC Callsign configurations</returns>
        public IEnumerable<EATCCallsign> GetATCCallsigns(ATCCallSignSpecification flightSpec)
        {
            // Returns every configuration the chain accepts; the caller decides which one to use.
            return GetMatches(flightSpec);
        }

        /// <summary>
        /// Replace the flight number with an ATC Callsign
        /// </summary>
        /// <param name="callsigns">The ATC Callsign configurations</param>
        /// <param name="FLTNumber">The flightnumber that should be replaced if an ATC Callsign configuration is found</param>
        /// <returns>The ATC callsign configurations first link</returns>
        public static string ReplaceATCCallsign(IEnumerable<EATCCallsign> callsigns, string FLTNumber)
        {
            // Stays null when there are no configurations, so the caller gets null back.
            string atcCallSign = null;

            if (callsigns.Count() > 0)
            {
                // Only the first configuration is used; any others are ignored.
                atcCallSign = callsigns.FirstOrDefault().ATCCallsign;
                var commercialFlightNumber = callsigns.FirstOrDefault().CommercialFlightNumber;
                if (!string.IsNullOrEmpty(atcCallSign) && !string.IsNullOrEmpty(commercialFlightNumber))
                {
                    // When both values start with "$", they are patterns for part of the flight
                    // number rather than whole callsigns.
                    if (atcCallSign.StartsWith("$") && commercialFlightNumber.StartsWith("$"))
                    {
                        // Trim removes '$' from both ends, so commercial "$AB" and ATC "$XY" turn
                        // flight number "AB123" into "XY123".
                        atcCallSign = FLTNumber.Replace(commercialFlightNumber.Trim(new char[] { '$' }), atcCallSign.Trim(new char[] { '$' }));
                    }
                }
            }

            // Without the "$" form, this is the first configuration's ATCCallsign unchanged.
            return atcCallSign;
        }
    }
}
