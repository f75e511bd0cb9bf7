/*
 * Chooses which approach procedures for the destination airport can follow a flight's route, a
 * STAR or a given enroute point. The public entry points return early on a missing destination
 * airport, then call PossibleApproaches. PossibleApproaches filters the shared ApproachCollection,
 * matches approaches to a connection point through GetPossibleApproaches, falls back to
 * GetPossibleApproachesFromStar, and then removes duplicates. Matches that join mid-procedure are
 * returned as new SidStarWrapper instances that start at the joining point. ApproachCollection
 * must be set before any lookup runs.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDatabase.Route
{
    public class ApproachSpecifier
    {
        /// <summary>
        /// Only checked against null here; a null airport makes both public lookups return an empty
        /// list.
        /// </summary>
        public EAirport DestinationAirport { get; set; }
        /// <summary>
        /// Candidate approaches for every lookup; entries may be null and are skipped, but the list
        /// itself must not be null when a lookup reaches PossibleApproaches.
        /// </summary>
        public List<ISidStarWrapper> ApproachCollection { get; private set; }

        public ApproachSpecifier()
        {
            this.ApproachCollection = new List<ISidStarWrapper>();
        }
        /// <summary>
        /// Treats both a null and an empty collection as not initialized.
        /// </summary>
        public bool HasApproachCollectionBeenInitialized()
        {
            return this.ApproachCollection != null && this.ApproachCollection.Any();
        }

        public void SetApproachCollection(List<ISidStarWrapper> approachCollection)
        {
            this.ApproachCollection = approachCollection;
        }

        /// <summary>
        /// With a STAR, approaches are matched to the STAR's last point. Without one, they are
        /// matched to the last part of the ATC route. If nothing matches in the no-STAR case, every
        /// approach is returned unfiltered.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableApproaches(Route route, string destinationRunwayIdentifier, bool doesRouteContainStar,  ISidStarWrapper star = null, bool shouldAlwaysConnectApproachesToStars = false)
        {
            var approaches = new List<ISidStarWrapper>();
            if (route == null)
            {
                throw new ArgumentNullException("route");
            }

            if (this.DestinationAirport == null)
            {
                return approaches;
            }

            if (star != null)
            {
                // A STAR with no path gives an empty connection point, which GetPossibleApproaches
                // treats as "no point filter".
                string starPoint = star.Path == null || !star.Path.Any() ? string.Empty : star.Path.LastPoint().Identifier;
                var possibleApproaches = PossibleApproaches(starPoint, star);
                if (possibleApproaches != null && possibleApproaches.Any())
                {
                    return possibleApproaches;
                }

                // Second chance when nothing joins the STAR's end point. It first tries approaches
                // without the STAR's runway filter, trimming those that begin with a transition to
                // their longest path. Failing that, it tries all approaches for the STAR's runway.
                if (shouldAlwaysConnectApproachesToStars)
                {
                    possibleApproaches = PossibleApproaches(null, approachTransitionOption: ApproachTransitionOption.InitialPartIsNotTransition);
                    if (possibleApproaches == null || !possibleApproaches.Any())
                    {
                        possibleApproaches = PossibleApproaches(null, star);
                    }
                }
                
                // May be an empty list when shouldAlwaysConnectApproachesToStars is false.
                return possibleApproaches;
            }

            var routeSegmentParts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute);
            if (!routeSegmentParts.Any())
            {
                return approaches;
            }
            
            // When the route already ends in a STAR, approaches stays empty here, so control falls
            // through to the unfiltered lookup below.
            if (!doesRouteContainStar)
            {
                approaches = PossibleApproaches(routeSegmentParts.Last());
            }

            // star is always null at this point because the STAR branch above returns, so any
            // empty result becomes the full unfiltered approach list.
            if (star == null && !approaches.Any())
            {
                return PossibleApproaches(null);
            }

            return approaches;
        }

        /// <summary>
        /// Unlike AvailableApproaches, there is no unfiltered fallback: if nothing touches
        /// enroutePoint, the result is empty.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableApproachesFromEnroutePoint(Route route, string destinationRunwayIdentifier, string enroutePoint)
        {
            var approaches = new List<ISidStarWrapper>();
            if (route == null)
            {
                throw new ArgumentNullException("route");
            }

            if (this.DestinationAirport == null)
            {
                return approaches;
            }

            approaches = PossibleApproaches(enroutePoint);
            return approaches;
        }

        /// <summary>
        /// An empty or null starPoint disables point matching. A STAR restricts candidates to its
        /// runway when it names one, and also switches GetPossibleApproaches into STAR mode.
        /// </summary>
        private List<ISidStarWrapper> PossibleApproaches(string starPoint, ISidStarWrapper star = null, ApproachTransitionOption approachTransitionOption = ApproachTransitionOption.All)
        {
            var approaches = new List<ISidStarWrapper>();
            // Throws if ApproachCollection was set to null via SetApproachCollection.
            var availableApproaches = this.ApproachCollection.Where(a => a != null).ToList();
            var starRunwayIdentifier = string.Empty;
            var hasStar = star != null;
            if (hasStar)
            {
                starRunwayIdentifier = star.RunwayIdentifier;
            }

            if(!string.IsNullOrEmpty(starRunwayIdentifier))
            {
                availableApproaches = availableApproaches.Where(a => a.RunwayIdentifier == starRunwayIdentifier).ToList();
            }

            approaches = GetPossibleApproaches(availableApproaches, starPoint, hasStar, approachTransitionOption);
            if (hasStar)
            {
                // STAR fallback: if no approach path contains or begins at the STAR end point,
                // approaches whose parts start there are expanded into one wrapper per complete
                // path.
                if (approaches == null || !approaches.Any())
                {
                    approaches = GetPossibleApproachesFromStar(availableApproaches, starPoint);
                }
            }
            
            return GetUniqueApproachWrappers(approaches);
        }

        /// <summary>
        /// For each complete path without enroute transitions, a wrapper is created starting at
        /// that path's first point. Wrappers with the same approach identifier, runway and start
        /// point are added once. The cast assumes each entry is a SidStarWrapper.
        /// </summary>
        private List<ISidStarWrapper> GetPossibleApproachesFromStar(List<ISidStarWrapper> approaches, string starPoint)
        {
            var finalApproaches = new List<ISidStarWrapper>();
            foreach (var approach in approaches.Where(a => string.IsNullOrEmpty(starPoint) || a.HasPartsStartingAt(starPoint)))
            {
                var pathOptions = approach.GetCompletePathsWithoutEnrouteTransitions(approach.RunwayIdentifier);
                if (pathOptions != null)
                {
                    foreach (var path in pathOptions )
                    {
                        if (path != null && path.Any())
                        {
                            var point = path.FirstPoint();
                            if (!finalApproaches.Any(a => a.Identifier == approach.Identifier 
                                                    && a.RunwayIdentifier == approach.RunwayIdentifier
                                                    && a.EnroutePoint == point))
                            {
                                var approachWrapper = approach as SidStarWrapper;
                                var sidStarPath = new SidStarWrapper(approachWrapper.SidStar, approachWrapper.Runway, point);
                                finalApproaches.Add(sidStarPath);
                            }
                        }
                    }
                }
            }

            return finalApproaches;
        }

        /// <summary>
        /// Candidates must contain starPoint somewhere in their path unless starPoint is empty.
        /// InitialPartIsTransition keeps only approaches whose first part is a transition.
        /// </summary>
        private List<ISidStarWrapper> GetPossibleApproaches(List<ISidStarWrapper> approaches, string starPoint, bool doesRouteContainStar, ApproachTransitionOption approachTransitionOption)
        {
            var finalApproaches = new List<ISidStarWrapper>();
            foreach (var approach in approaches.Where(a => string.IsNullOrEmpty(starPoint) || (a.Path != null && a.Path.Points != null  && a.Path.Points.Any(p => p.Identifier == starPoint))))
            {
                if (approach != null)
                {
                    if (approachTransitionOption != ApproachTransitionOption.InitialPartIsTransition || approach.IsFirstPartApproachTransition())
                    { 
                        // Approaches that open with a transition are not used whole; they are
                        // re-wrapped to begin at the first point of their longest complete path
                        // without enroute transitions.
                        if(approachTransitionOption == ApproachTransitionOption.InitialPartIsNotTransition && approach.IsFirstPartApproachTransition())
                        {
                            var possiblePaths = approach.GetCompletePathsWithoutEnrouteTransitions(approach.RunwayIdentifier);
                            if (possiblePaths != null && possiblePaths.Any())
                            {
                                var path = GetLongestPath(possiblePaths);
                                if (path != null)
                                {
                                    var approachWrapper = approach as SidStarWrapper;
                                    var sidStarPath = new SidStarWrapper(approachWrapper.SidStar, approachWrapper.Runway, path.Points.First());
                                    finalApproaches.Add(sidStarPath);
                                }
                            }
                        }
                        else if (!doesRouteContainStar)
                        {
                            // No-STAR mode keeps the approach as-is if it begins at starPoint. An
                            // empty starPoint also keeps it as-is, since the path must be
                            // non-empty.
                            if (approach.Path != null && approach.Path.Any())
                            {
                                if (string.IsNullOrEmpty(starPoint) || approach.Path.FirstPoint().Identifier == starPoint)
                                {
                                    finalApproaches.Add(approach);
                                }
                            }
                            
                            if(approach.Path != null && approach.Path.Points != null)
                            {
                                // A route point inside the approach also yields one wrapper per
                                // complete path built from parts starting there. For example,
                                // point B on approach A-B-C gives a wrapper entering at the first
                                // point of each such path. Duplicates by identifier, runway and
                                // entry point are skipped.
                                if (approach.Path.Points.Any(p => p.Identifier == starPoint))
                                {
                                    var paths = approach.GetCompletePathsFromPartsStartingAt(starPoint);
                                    if (paths != null)
                                    {
                                        foreach (var path in paths)
                                        {
                                            if (path != null && path.Any())
                                            {
                                                var point = path.FirstPoint();
                                                if (!finalApproaches.Any(a => a.Identifier == approach.Identifier
                                                                        && a.RunwayIdentifier == approach.RunwayIdentifier
                                                                        && a.EnroutePoint == point))
                                                {
                                                    var approachWrapper = approach as SidStarWrapper;
                                                    var sidStarPath = new SidStarWrapper(approachWrapper.SidStar, approachWrapper.Runway, point);
                                                    finalApproaches.Add(sidStarPath);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        
                        }
                        else if (approach.Path != null && approach.Path.Any() && approach.Path.FirstPoint().Identifier == starPoint)
                        {
                            finalApproaches.Add(approach);
                        }
                    }
                }
            }

            return finalApproaches;
        }

        /// <summary>
        /// Picks the path with the greatest summed leg distance. While the best distance is still
        /// zero, every path replaces the current choice. So distances [0, 0] choose the second
        /// path, [0, 5, 3] choose the 5, and a positive tie keeps the earlier path.
        /// </summary>
        private ESIDSTARMultiPartPath GetLongestPath(IEnumerable<ESIDSTARMultiPartPath> paths)
        {
            if (paths == null || !paths.Any())
            {
                return null;
            }
            
            ESIDSTARMultiPartPath pathWithLongestDistance = null;
            double pathLongestDistance = 0;
            foreach (var path in paths)
            {
                var currentDistance = CalculatePathDistance(path);
                if (Math.Abs(pathLongestDistance) < double.Epsilon || currentDistance > pathLongestDistance)
                {
                    pathLongestDistance = currentDistance;
                    pathWithLongestDistance = path;
                }
            }

            return pathWithLongestDistance;
        }

        /// <summary>
        /// Sums the distances between consecutive points, so a path with one point gives 0.
        /// </summary>
        private double CalculatePathDistance(ESIDSTARMultiPartPath path)
        {
            if (path == null || path.Points == null || !path.Points.Any())
            {
                return 0;
            }

            double distance = 0;
            ESIDSTARPoint previousPoint = null;
            foreach (var point in path.Points)
            {
                if (previousPoint != null)
                {
                    // Legs with a missing position add 0 through CalculateDistance, so the total
                    // can understate the real length.
                    distance += CalculateDistance(previousPoint.Position, point.Position);
                }

                previousPoint = point;
            }

            return distance;
        }

        private double CalculateDistance(ISphericalCoordinate fromPoint, ISphericalCoordinate toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                return 0;
            }

            // The casts assume both positions also implement ICoordinate.
            return ((ICoordinate)fromPoint).CalcDistanceTo((ICoordinate)toPoint, true);
        }

        /// <summary>
        /// Order-preserving deduplication that keeps the first wrapper for each combination of
        /// identifier, runway, entry point identifier and path identifier. It compares each wrapper
        /// against all kept ones, so the cost grows quadratically with list size.
        /// </summary>
        private List<ISidStarWrapper> GetUniqueApproachWrappers(List<ISidStarWrapper> approachWrappers)
        {
            List<ISidStarWrapper> uniqueApproachWrappers = new List<ISidStarWrapper>();
            foreach (var approachWrapper in approachWrappers)
            {
                if (!uniqueApproachWrappers.Any(a => a.Identifier == approachWrapper.Identifier
                                                    && a.RunwayIdentifier == approachWrapper.RunwayIdentifier
                                                    && a.EnroutePointIdentifier == approachWrapper.EnroutePointIdentifier
                                                    && a.Path.Identifier == approachWrapper.Path.Identifier))
                {
                    uniqueApproachWrappers.Add(approachWrapper);
                }
            }

            return uniqueApproachWrappers;
        }
    }
}
