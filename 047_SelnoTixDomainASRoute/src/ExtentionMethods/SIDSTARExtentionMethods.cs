/*
 * Extension helpers for SID and STAR procedures and for building their calculation settings.
 * DoesSIDEndInPoint and DoesSTARBeginInPoint walk each complete path for each runway connection of
 * a procedure and report whether any non-empty path ends, or begins, at a point with the given
 * identifier. GetSidStarCalculationSpecification starts from the object that
 * GetDefaultSIDSTARCalculationSpecification returns, copies the flight specification's options
 * over it when they exist, and then applies any runway identifiers given.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute.ExtentionMethods
{
    public static class SIDSTARExtentionMethods
    {
        /// <summary>
        /// Only a STAR type is rejected; any other SimpleType value is searched. Identifiers are
        /// compared with ==, so the match is ordinal and case-sensitive, and the search stops at
        /// the first match.
        /// </summary>
        public static bool DoesSIDEndInPoint(this ESIDSTAR sid, string pointId)
        {
            if (sid.SimpleType == ESIDSTAR.SIDOrSTAR.STAR)
            {
                throw new Exception("This method can only be used for SID types");
            }

            foreach (var runway in sid.RunwayConnections)
            {
                var completePaths = sid.GetCompletePaths(runway, false);

                if (completePaths.Any())
                {
                    foreach (var completePath in completePaths)
                    {
                        // Empty paths are skipped before LastPoint is called on them.
                        if (!completePath.Any())
                        {
                            continue;
                        }

                        if (completePath.LastPoint().Identifier == pointId)
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }
        
        /// <summary>
        /// Mirror of DoesSIDEndInPoint: it rejects only SID types and tests each path's first point
        /// instead of its last.
        /// </summary>
        public static bool DoesSTARBeginInPoint(this ESIDSTAR star, string pointId)
        {
            if (star.SimpleType == ESIDSTAR.SIDOrSTAR.SID)
            {
                throw new Exception("This method can only be used for STAR types");
            }

            foreach (var runway in star.RunwayConnections)
            {
                var completePaths = star.GetCompletePaths(runway, false);

                if (completePaths.Any())
                {
                    foreach (var completePath in completePaths)
                    {
                        if (!completePath.Any())
                        {
                            continue;
                        }

                        if (completePath.FirstPoint().Identifier == pointId)
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }
        
        /// <summary>
        /// A null flightSpecification is accepted. When options exist, all ten settings are copied,
        /// including both force flags, so the default true values survive only when the flight
        /// specification or its options are null. Null or empty runway identifiers leave the
        /// specification's own values in place.
        /// </summary>
        public static IESIDSTARCalculationSpecification GetSidStarCalculationSpecification(this IEFlightSpecification flightSpecification, string departureRunwayIdentifier, string destinationRunwayIdentifier)
        {
            var specification = GetDefaultSIDSTARCalculationSpecification();

            if (flightSpecification != null && flightSpecification.SIDSTARCalculationOptions != null)
            {
                specification.FullSIDSTARCalculation = flightSpecification.SIDSTARCalculationOptions.FullSIDSTARCalculation;
                specification.DefaultSIDDistance = flightSpecification.SIDSTARCalculationOptions.DefaultSIDDistance;
                specification.DefaultSTARDistance = flightSpecification.SIDSTARCalculationOptions.DefaultSTARDistance;
                specification.ForceUseNamedSid = flightSpecification.SIDSTARCalculationOptions.ForceUseNamedSid;
                specification.ForceUseNamedStar = flightSpecification.SIDSTARCalculationOptions.ForceUseNamedStar;
                specification.UseLongestSIDSTAR = flightSpecification.SIDSTARCalculationOptions.UseLongestSIDSTAR;
                specification.UseShortestSIDSTAR = flightSpecification.SIDSTARCalculationOptions.UseShortestSIDSTAR;
                specification.UseStaticSIDSTARDistance = flightSpecification.SIDSTARCalculationOptions.UseStaticSIDSTARDistance;
                specification.ShouldAddApproachEnrouteTransitionsToSTARList = flightSpecification.SIDSTARCalculationOptions.ShouldAddApproachEnrouteTransitionsToSTARList;
                specification.ShouldAlwaysConnectApproachesToStars = flightSpecification.SIDSTARCalculationOptions.ShouldAlwaysConnectApproachesToStars;
            }

            if (!string.IsNullOrEmpty(departureRunwayIdentifier))
            {
                specification.DepartureRunwayIdentifier = departureRunwayIdentifier;
            }

            if (!string.IsNullOrEmpty(destinationRunwayIdentifier))
            {
                specification.DestinationRunwayIdentifier = destinationRunwayIdentifier;
            }

            return specification;
        }
        
        /// <summary>
        /// Returns a new object on each call, so callers can change it without affecting each
        /// other; both force-named flags start true and the other settings keep the type's own
        /// defaults.
        /// </summary>
        public static IESIDSTARCalculationSpecification GetDefaultSIDSTARCalculationSpecification()
        {
            return new ESIDSTARCalculationSpecification
            {
                ForceUseNamedSid = true,
                ForceUseNamedStar = true
            };
        }
    }
}
