/*
 * Base for flight-rule types that format filing fields (route, other info, flight level, speed)
 * and that choose which rule applies to a route segment. GetFlightRules decides from the segment
 * type and the specification's planned rule, and it hands PDP segments to GetPDPFlightRules, which
 * also weighs the enroute alternate airport. When a rule is resolved to a different one, a new
 * instance is built that carries only Speed, and Flightlevel stays at its default.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Utility.ASUnits.Pressure;
    
    public abstract class EFlightRule : IEFlightRules
    {
        public virtual int Speed { get; set; }

        public virtual int Flightlevel { get; set; }
        
        public abstract string FormatATCRoute(string atcRoute);

        public abstract string FormatOtherInfo(IFlightLog flightLog);

        public abstract string FormatFlightLevel(ASFlightLevel flightLevel);

        public abstract string FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit);

        public abstract string FormatSpeed(string speed);

        public abstract string ShortName { get; }

        public abstract IEFlightRules Clone();

        /// <summary>
        /// Gets the flight rules.
        /// </summary>
        /// <param name="specificRouteType">Type of the specific route.</param>
        /// <param name="flightSpec">The flight spec.</param>
        /// <returns>Flight rules types.</returns>
        public static IEFlightRules GetFlightRules(SpecificRouteType specificRouteType, IEFlightSpecification flightSpec)
        {
            // With no specification there is nothing to choose from, so IFR is the fallback.
            if (flightSpec == null)
            {
                return new EInstrumentalFlightRules();
            }

            // Always IFR for OATCr units
            if (specificRouteType == SpecificRouteType.OATCr)
            {
                return new EInstrumentalFlightRules();
            }

            if (specificRouteType == SpecificRouteType.PDP)
            {
                return GetPDPFlightRules(flightSpec);
            }

            // A pure IFR or VFR rule is returned as the same instance the specification holds, not
            // a clone, so changes made to the result reach the specification.
            IEFlightRules flightRules = flightSpec.FlightRules;

            if (flightRules is EInstrumentalFlightRules)
            {
                return flightRules;
            }

            if (flightRules is EVisualFlightRules)
            {
                return flightRules;
            }

            // A VFR-then-IFR rule is split by segment: departure-to-destination in either
            // direction is filed IFR, and destination-to-alternate is filed VFR. Any other segment
            // type falls through and gets the mixed rule itself.
            if (flightRules is VFRThenIFRFlightRule)
            {
                if (specificRouteType == SpecificRouteType.DepartureToDestination || specificRouteType == SpecificRouteType.DepartureToDestinationReversed)
                {
                    return new EInstrumentalFlightRules { Speed = flightRules.Speed };
                }

                if (specificRouteType == SpecificRouteType.DestinationToAlternate)
                {
                    return new EVisualFlightRules { Speed = flightRules.Speed };
                }
            }

            // This is the mirror case: departure-to-destination is filed VFR, and
            // destination-to-alternate is filed IFR.
            if (flightRules is IFRThenVFRFlightRule)
            {
                if (specificRouteType == SpecificRouteType.DepartureToDestination || specificRouteType == SpecificRouteType.DepartureToDestinationReversed)
                {
                    return new EVisualFlightRules { Speed = flightRules.Speed };
                }

                if (specificRouteType == SpecificRouteType.DestinationToAlternate)
                {
                    return new EInstrumentalFlightRules { Speed = flightRules.Speed };
                }
            }
            // Reached for a mixed rule on any other segment type and for any other rule type. A
            // null FlightRules on the specification comes back as null here.
            return flightRules;
        }

        /// <summary>
        /// Without a PDP enroute alternate, a pure rule stays as it is and both mixed rules
        /// collapse to IFR. With an alternate, its IFR flag decides the result, and any value other
        /// than true counts as not IFR. For example, IFR with a non-IFR alternate becomes
        /// IFR-then-VFR, and VFR with an IFR alternate becomes VFR-then-IFR.
        /// </summary>
        private static IEFlightRules GetPDPFlightRules(IEFlightSpecification flightSpec)
        {
            IEFlightRules flightRules = flightSpec.FlightRules;

            if (flightRules is EInstrumentalFlightRules)
            {
                if (flightSpec.PDPEnrouteAlternateAirport == null)
                {
                    // No PDP Alternate Airport present.
                    return flightRules; 
                }

                if (flightSpec.PDPEnrouteAlternateAirport.IFR == true)
                {
                    return flightRules; // IFR IFR
                }

                return new IFRThenVFRFlightRule { Speed = flightRules.Speed }; // IFR VFR
            }

            if (flightRules is EVisualFlightRules)
            {
                if (flightSpec.PDPEnrouteAlternateAirport == null)
                {
                    return flightRules; // No PDP Alternate Airport present.
                }

                if (flightSpec.PDPEnrouteAlternateAirport.IFR == true)
                {
                    return new VFRThenIFRFlightRule { Speed = flightRules.Speed }; // VFR IFR
                }

                return flightRules; // VFR VFR
            }

            // VFR-then-IFR keeps itself when the alternate is IFR and switches to IFR-then-VFR
            // when it is not.
            if (flightRules is VFRThenIFRFlightRule)
            {
                if (flightSpec.PDPEnrouteAlternateAirport == null)
                {
                    return new EInstrumentalFlightRules { Speed = flightRules.Speed }; // VFR IFR -> IFR IFR
                }

                if (flightSpec.PDPEnrouteAlternateAirport.IFR == true)
                {
                    return flightRules; // VFR IFR VFR IFR
                }

                return new IFRThenVFRFlightRule { Speed = flightRules.Speed }; // VFR IFR VFR VFR
            }

            // IFR-then-VFR becomes plain IFR when the alternate is IFR and keeps itself otherwise.
            if (flightRules is IFRThenVFRFlightRule)
            {
                if (flightSpec.PDPEnrouteAlternateAirport == null)
                {
                    return new EInstrumentalFlightRules { Speed = flightRules.Speed }; // IFR VFR -> IFR IFR
                }

                if (flightSpec.PDPEnrouteAlternateAirport.IFR == true)
                {
                    return new EInstrumentalFlightRules { Speed = flightRules.Speed }; // IFR VFR IFR IFR
                }

                return flightRules; // IFR VFR IFR VFR
            }

            // Reached for a null rule or any rule type not listed above, so a new EFlightRule
            // subclass must be added here or PDP segments throw.
            throw new System.ArgumentException("The destination flight rules type is not valid");
        }
    }
}
