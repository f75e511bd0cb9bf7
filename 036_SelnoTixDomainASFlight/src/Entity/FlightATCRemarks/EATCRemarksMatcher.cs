/*
 * Selects the ATC remark configurations that apply to a flight specification. The constructor
 * hands the remark list to the ASMatcher base and builds an AndRuleChain of eight rules, each
 * comparing one flight property with one remark property. GetATCRemarks then returns what the base
 * GetMatches yields for a spec. Every rule uses TrueOnEitherEmpty, so a field left empty on either
 * side does not exclude a remark.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASRuleEngine;

namespace SelnoTix.Domain.ASFlight.Entity.FlightATCRemarks
{	
	public class EATCRemarksMatcher : ASMatcher<EFlightSpecification, EATCRemarks>
	{
		/// <summary>
		/// The remark collection goes to the ASMatcher base; the chain built below decides which of
		/// them a given flight specification selects.
		/// </summary>
		public EATCRemarksMatcher(IEnumerable<EATCRemarks> remarks) : base(remarks)
		{			
			// Example: a remark with empty FltNumber, a DepartureAirportIdentifier equal to the
			// spec's departure identifier ignoring case, and Weekdays containing the departure day
			// passes those three rules. A spec with a null DepartureAirport maps to an empty
			// string, which the either-empty setting accepts. FromTime and ToTime bound the
			// departure time from both sides, and an empty bound leaves that side open.
			var chain = new AndRuleChain<EFlightSpecification, EATCRemarks>();

			//FLT NUMBER
			chain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.FLTNumber,
				searchProp: rmk => rmk.FltNumber,
				EmptyAction.TrueOnEitherEmpty,
				ignoreCase: true,
				description: "Returns true if the 'Flight number' in the ATC remarks configuration is empty or if it's equal to the flight number on the Flight Specification"
			));
			//DEPARTURE ICAOCODE
			chain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DepartureAirport == null ? string.Empty : flightSpec.DepartureAirport.Identifier,
				searchProp: rmk => rmk.DepartureAirportIdentifier,
				EmptyAction.TrueOnEitherEmpty,
				ignoreCase: true,
				description: "Returns true if the 'Departure airport' in the ATC remarks configuration is empty or if it's equal to the departure airport icaocode on the Flight Specification"
			));
			//DESTINATION ICAOCODE
			chain.AddRule(new StringPropertyEqualsRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DestinationAirport == null ? string.Empty : flightSpec.DestinationAirport.Identifier,
				searchProp: rmk => rmk.DestinationAirportIdentifier,
				EmptyAction.TrueOnEitherEmpty,
				ignoreCase: true,
				description: "Returns true if the 'Destination airport' in the ATC remarks configuration is empty or if it's equal to the destination airport icaocode on the Flight Specification"
			));
			//WEEKDAYS
			chain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DepartureTime.DayOfWeek,
				searchProp: rmk => rmk.Weekdays,
				EmptyAction.TrueOnEitherEmpty,
				description: "Returns true if the 'Weekdays' in the ATC remarks configuration is empty or if it matches the day of week of the departure time on the Flight Specification"
			));
			//FROM TIME
			chain.AddRule(new PropertyCompareRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DepartureTime,
				searchProp: rmk => rmk.FromTime,
				req: CompareRequirement.SmallerThanOrEqual,
				EmptyAction.TrueOnEitherEmpty,
				description: $"Returns true if the 'From time' in the ATC remarks configuration is empty or if it's before or equal to the departure time on the Flight Specification"
			));
			//TO TIME
			chain.AddRule(new PropertyCompareRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DepartureTime,
				searchProp: rmk => rmk.ToTime,
				req: CompareRequirement.BiggerThanOrEqual,
				EmptyAction.TrueOnEitherEmpty,
				description: $"Returns true if the 'To Time' in the ATC remarks configuration is empty or if it's after or equal to the departure time on the Flight Specification"
			));
			//DESTINATION FIR
			chain.AddRule(new SearchSequenceContainsRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.DestinationFIR,
				searchProp: rmk => rmk.ToFIR,
				EmptyAction.TrueOnEitherEmpty,
				description: $"Returns true if the 'To FIR' in the ATC remarks configuration is empty or if it's equal to the destination FIR on the Flight Specification"
			));
			//FIR LIST
			chain.AddRule(new SequenceContainsCommonObjectRule<EFlightSpecification, EATCRemarks>(
				specProp: flightSpec => flightSpec.FirList,
				searchProp: rmk => rmk.OverFIR,
				EmptyAction.TrueOnEitherEmpty,
				description: $"Returns true if the 'Over FIR' in the ATC remarks configuration is empty or if it matches the FIR list on the Flight Specification"
			));
			
			// Rule is assigned only after every rule has been added, so the matcher is complete
			// once the constructor returns.
			Rule = chain;
		}
		
		/// <summary>
		/// Returns whatever the base GetMatches yields for this spec under the chain assigned to
		/// Rule.
		/// </summary>
		public IEnumerable<EATCRemarks> GetATCRemarks(EFlightSpecification flightSpec) => GetMatches(flightSpec);
	}
}
