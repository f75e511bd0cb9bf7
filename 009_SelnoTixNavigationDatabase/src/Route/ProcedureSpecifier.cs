/*
 * Picks the SID, STAR, approach and missed-approach procedures that fit a route, by splitting the
 * route's ATC string into parts and matching them against wrapper collections. A leading part may
 * name a SID and be followed by its exit point, and a trailing part may name a STAR and be
 * preceded by its entry point. The SID and STAR lists start empty and must be supplied through
 * SetSidCollection and SetStarCollection before the queries return anything. Approach queries go
 * to one ApproachSpecifier that is created lazily and reused. Most public calls also reset
 * DepartureAirport or DestinationAirport as a side effect, so later calls such as
 * ApproachCollection see the airport left by the last query.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Route
{
    using global::SelnoTix.NavigationDatabase.Route;
    public class ProcedureSpecifier
    {
        #region Fields
        /// <summary>
        /// Taken from the repository once at construction; every airport lookup matches on
        /// Identifier with FirstOrDefault, so the first airport with a given identifier wins.
        /// </summary>
        private readonly List<EAirport> m_Airports;
        /// <summary>
        /// Guards the lazy fill of m_DepartureAirportApproaches so concurrent readers of
        /// DepartureAirportApproaches do not load or append twice.
        /// </summary>
        private readonly object m_DepartureAirportApproaches_LockObject = new object();
        /// <summary>
        /// Cache of approach procedures for the departure airport, filled on demand by
        /// DepartureAirportApproaches and read by both missed-approach queries.
        /// </summary>
        private List<ESIDSTAR> m_DepartureAirportApproaches;

        private readonly IPoint m_PreviousPoint;
        private readonly NavigationRepository m_Repository;
        /// <summary>
        /// Created on the first GetApproachSpecifier call and then shared by every approach query;
        /// its DestinationAirport is overwritten as calls come in.
        /// </summary>
        private ApproachSpecifier _approachSpecifier;
        #endregion

        #region Constructor
        /// <summary>
        /// The SID and STAR collections start as empty lists, so AvailableSids and AvailableStars
        /// return nothing until the setters below are called.
        /// </summary>
        public ProcedureSpecifier(NavigationRepository repository)
        {
            m_Repository = repository;
            m_Airports = m_Repository.Airports;
            SidCollection = new List<ISidStarWrapper>();
            StarCollection = new List<ISidStarWrapper>();
        }
        #endregion

        #region Public Interface

        /// <summary>
        /// Resolves the destination airport, splits the ATC route and filters StarCollection for a
        /// STAR that fits the route's end; an unknown airport or an empty route yields an empty
        /// list, while a null route throws.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableStars(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool shouldIncludeByATCOnlyProcedures = false)
        {
            var tempAvailableStars = new List<ISidStarWrapper>();
            if (route == null)
            {
                throw new ArgumentNullException("route");
            }
            // Assigning the property here also changes the airport later used by
            // ApproachCollection, AvailableApproachesFromEnroutePoint and
            // HasApproachCollectionBeenInitialized.
            DestinationAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DestinationAirport);
            if (DestinationAirport == null)
            {
                return tempAvailableStars;
            }
            var parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute);
            if (!parts.Any())
            {
                return tempAvailableStars;
            }
            bool routeHasStar = IsStar(parts); /// route contains star
            if (routeHasStar)
            {
                // With parts like [..., "FIXB", "STAR1"] the entry point is "FIXB" and the name
                // "STAR1" restricts the search to that STAR; the route's own force flag decides
                // whether the start-point test is skipped.
                tempAvailableStars = PossibleStars(DestinationAirport, destinationRunwayIdentifier, parts[parts.Count() - 2], route.ForceUseStarInATCRoute, (parts.Last())).Where(s => {
                    return !DoesNoUseStarListContainStarIdentifier(s.Identifier, noUseStars, destinationRunwayIdentifier);
                }).ToList();
            }
            else // does not contain star
            {
                // Without a STAR in the route, the last part is taken as the point a STAR must
                // start at, and no name is passed, so every STAR starting there is a candidate.
                tempAvailableStars = PossibleStars(DestinationAirport, destinationRunwayIdentifier, parts.Last(), false).Where(s => {
                    return noUseStars != null &&
                    !DoesNoUseStarListContainStarIdentifier(s.Identifier, noUseStars, destinationRunwayIdentifier);
                }).ToList();
            }
            return tempAvailableStars;
        }

        /// <summary>
        /// Works like AvailableStars but takes the force flag as a parameter instead of from the
        /// route, and passes the STAR name on only when forcing.
        /// </summary>
        public IEnumerable<ISidStarWrapper> PossibleStars(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool forceUseNamedStar)
        {
            var tempAvailableStars = new List<ISidStarWrapper>();
            if (route == null)
            {
                throw new ArgumentNullException("route");
            }
            DestinationAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DestinationAirport);
            if (DestinationAirport == null)
            {
                return tempAvailableStars;
            }
            List<string> parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute);
            if (!parts.Any())
            {
                return tempAvailableStars;
            }
            string starIntersection = String.Empty;
            string starName = null;
            if (IsStar(parts))
            {
                starIntersection = parts[parts.Count() - 2];
                // When not forcing, starName stays null, so the private overload matches any STAR
                // starting at the entry point rather than only the named one.
                if (forceUseNamedStar) { starName = parts[parts.Count() - 1]; }
            }
            else
            {
                starIntersection = parts.Last();
            }
            tempAvailableStars = PossibleStars(DestinationAirport, destinationRunwayIdentifier, starIntersection, forceUseNamedStar, starName).Where(s => {
                return
               !DoesNoUseStarListContainStarIdentifier(s.Identifier, noUseStars, destinationRunwayIdentifier);
            }).ToList();
            return tempAvailableStars;
        }

        /// <summary>
        /// Narrows StarCollection by name (when given), then by runway (when given), then by start
        /// point, and finally keeps only STARs whose path contains StarPoint.
        /// </summary>
        private List<ISidStarWrapper> PossibleStars(EAirport destinationAirport, string destinationRunwayIdentifier,
                                             string StarPoint, bool forceUseNamedStar, string starname = null)
        {
            var temp = new List<ISidStarWrapper>();
            List<ISidStarWrapper> starsAvailable = StarCollection;
            // Forcing needs a name: with no name the flag is cleared, so the start-point test can
            // never be skipped for the whole collection.
            if (starname == null) { forceUseNamedStar = false; }
            else {
                starsAvailable = StarCollection.Where(x => x.Identifier == starname).ToList(); // only named STAR
            }
            // An empty or null runway means STARs for every runway are kept.
            if (!string.IsNullOrEmpty(destinationRunwayIdentifier))
            {
                starsAvailable = starsAvailable.Where(x => x.RunwayIdentifier == destinationRunwayIdentifier).ToList();
            }

            foreach (var star in starsAvailable.Where(s => forceUseNamedStar || s.HasPartsStartingAt(StarPoint)))
            {
                if (star != null && star.Path != null && star.Path.Any())
                {
                    // Even a forced STAR is kept only if the entry point lies on its path.
                    if(star.Path.Points.Any(p => p.Identifier == StarPoint))
                    {
                        temp.Add(star);
                    }
                }
            }
            return temp;
        }

        /// <summary>
        /// This list is taken from the approach specifier and is based on the destination airport.
        /// </summary>
        public List<ISidStarWrapper> ApproachCollection
        {
            get
            {
                // Depends on DestinationAirport as left by the most recent call that set it.
                var approachSpecifier = GetApproachSpecifier(DestinationAirport);
                if (approachSpecifier == null)
                {
                    return new List<ISidStarWrapper>();
                }
                return approachSpecifier.ApproachCollection;
            }
        }

        /// <summary>
        /// Always returns the shared instance and never null; a null airport leaves the specifier's
        /// previous airport in place instead of clearing it.
        /// </summary>
        private ApproachSpecifier GetApproachSpecifier(EAirport destinationAirport)
        {
            var approachSpecifier = _approachSpecifier ?? (_approachSpecifier = new ApproachSpecifier());
            if (destinationAirport != null)
            {
                approachSpecifier.DestinationAirport = destinationAirport;
            }
            return approachSpecifier;
        }

        /// <summary>
        /// Points the shared specifier at the route's destination airport and tells it whether the
        /// route already ends in a STAR, so it can choose approaches that connect to that STAR or
        /// to the route's end.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableApproaches(Route route, string destinationRunwayIdentifier, ISidStarWrapper star = null, bool shouldAlwaysConnectApproachesToStars = false)
        {
            var approachSpecifier = GetApproachSpecifier(DestinationAirport);
            if (approachSpecifier == null)
            {
                return new List<ISidStarWrapper>();
            }
            // Unlike GetApproachSpecifier, this assignment is made even when the lookup finds
            // nothing, so the specifier is left with a null airport in that case.
            approachSpecifier.DestinationAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DestinationAirport);
            bool routeContainsStar = DoesRouteContainStar(route);
            return approachSpecifier.AvailableApproaches(route, destinationRunwayIdentifier, routeContainsStar, star, shouldAlwaysConnectApproachesToStars);
        }

        /// <summary>
        /// Uses the last ATC route part as the enroute point; an empty route gives an empty list.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableApproachesFromEnroutePoint(Route route, String destinationRunwayIdentifier)
        {
            var parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute);
            if (!parts.Any())
            {
                return new List<ISidStarWrapper>();
            }
            return AvailableApproachesFromEnroutePoint(route, destinationRunwayIdentifier, parts.Last());
        }

        /// <summary>
        /// Does not look up the route's destination airport itself; the specifier keeps whatever
        /// DestinationAirport was last set.
        /// </summary>
        public IEnumerable<ISidStarWrapper> AvailableApproachesFromEnroutePoint(Route route, String destinationRunwayIdentifier, String enroutePoint)
        {
            var approachSpecifier = GetApproachSpecifier(DestinationAirport);
            if (approachSpecifier == null)
            {
                return new List<ISidStarWrapper>();
            }
            return approachSpecifier.AvailableApproachesFromEnroutePoint(route, destinationRunwayIdentifier, enroutePoint);
        }

        /// <summary>
        /// This gets a list of sids available for the route on parameter.
        /// </summary>
        /// <param name="route"></param>
		/// <param name="noUseSids">A dictionary containing departing runways as keys and as values a list of sid identifiers.</param>
        public IEnumerable<ISidStarWrapper> AvailableSids(Route route, string departureRunwayIdentifier, Dictionary<string, List<string>> noUseSids, bool shouldIncludeByATCOnlyProcedures = false)
        {
            // A null route returns an empty list here, whereas the STAR methods throw.
            var availableSids = new List<ISidStarWrapper>();
            if (route == null)
            {
                return availableSids;
            }
            // Setting DepartureAirport also picks the airport whose approaches
            // DepartureAirportApproaches loads when its cache is empty.
            DepartureAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DepartureAirport); // should already be available from wrapper creation when configuring route
            if (DepartureAirport == null)
            {
                return availableSids;
            }
            var parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute); // could be more efficient if nav app provided list of parts
            if (!parts.Any())
            {
                return availableSids;
            }
            // True only when the first part names a SID whose path contains the second part.
            bool routeHasSid = IsSid(parts); /// route contains sid
            if (routeHasSid)
            {
                // if first applicable point contains "/" part, remove to allow Regex to work
                if (parts.Any() && parts[1].IndexOf("/", StringComparison.Ordinal) > 0)
                {
                    var temp = parts[1];
                    // For example "FIXA/X1" becomes "FIXA"; because the test is IndexOf > 0, a
                    // part that starts with "/" is left unchanged.
                    parts[1] = temp.Substring(0, temp.IndexOf("/", StringComparison.Ordinal));
                }
                // First part is the SID name and the trimmed second part is its exit point; the
                // route's force flag decides whether the end-point test is skipped.
                availableSids = PossibleSids(DepartureAirport, departureRunwayIdentifier, parts[1], route.ForceUseSidInATCRoute, parts.First()).Where(s => {
                    return !DoesNoUseSidListContainSidIdentifier(s.Identifier, noUseSids, departureRunwayIdentifier);
                }).ToList();
            }
            else // does not contain sid
            {
                // With no SID, the first part is treated as the point a SID must end at, and any
                // SID ending there qualifies.
                availableSids = PossibleSids(DepartureAirport, departureRunwayIdentifier, parts.First(), false).Where(s => {
                    return !DoesNoUseSidListContainSidIdentifier(s.Identifier, noUseSids, departureRunwayIdentifier);
                }).ToList();
            }
            return availableSids;
        }

        /// <summary>
        /// Checks if no use sid list contains the sid identifier.
        /// </summary>
        /// <param name="sidIdentifier">String containing sid identifier.</param>
        /// <param name="noUseSids">Keys are runways and values a list of sid identifiers.</param>
        /// <param name="departureRunwayIdentifier">Null if for all runways, specific runway if not.</param>
        /// <returns>True if contains, false if not.</returns>
        private bool DoesNoUseSidListContainSidIdentifier(string sidIdentifier, IEnumerable<KeyValuePair<string, List<string>>> noUseSids, string departureRunwayIdentifier)
        {
            if (noUseSids == null || !noUseSids.Any())
            {
                return false;
            }
            // With no runway given, every key applies, so a SID listed under any runway counts.
            foreach (var noUseSid in noUseSids)
            {
                if ((string.IsNullOrEmpty(departureRunwayIdentifier) || noUseSid.Key == departureRunwayIdentifier) && noUseSid.Value.Any(s => s == sidIdentifier))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Null or empty dictionary excludes nothing. For runway "09" with {"09": ["S1"], "27":
        /// ["S2"]}, only S1 is excluded; with a blank runway both S1 and S2 are.
        /// </summary>
        private bool DoesNoUseStarListContainStarIdentifier(string starIdentifier, Dictionary<string, List<string>> noUseStars, string destinationRunwayIdentifier)
        {
            if (noUseStars == null || !noUseStars.Any())
            {
                return false;
            }
            // As with SIDs, a blank runway lets every key apply, so a STAR listed under any runway
            // counts.
            foreach (var noUseStar in noUseStars)
            {
                if ((string.IsNullOrEmpty(destinationRunwayIdentifier) || noUseStar.Key == destinationRunwayIdentifier) && noUseStar.Value.Any(s => s == starIdentifier))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Builds one wrapper for each non-empty missed-approach path of each approach and runway
        /// connection at the departure airport, keyed by the path's last point; both airports must
        /// resolve, though only the departure airport's approaches are read.
        /// </summary>
        public IEnumerable<MissedApproachWrapper> AllMissedApproaches(Route route)
        {
            var availableMissedApproaches = new List<MissedApproachWrapper>();
            if (route == null)
            {
                return availableMissedApproaches;
            }
            DepartureAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DepartureAirport); // should already be available from wrapper creation when configuring route
            DestinationAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DestinationAirport);
            if (DepartureAirport == null)
            {
                return availableMissedApproaches;
            }
            if (DestinationAirport == null)
            {
                return availableMissedApproaches;
            }
            foreach (var approach in DepartureAirportApproaches) // inefficient - filter for destination and cache
            {
                foreach (var r in approach.RunwayConnections)
                {
                    var missedApproachPaths = approach.GetMissedApproachPaths(r);
                    foreach (var path in missedApproachPaths)
                    {
                        // Empty or null paths are skipped so that each wrapper gets a real end
                        // point.
                        if (path == null || path.Count() == 0)
                        {
                            continue;
                        }
                        var lastPoint = path.LastPoint();
                        var missedApproach = new MissedApproachWrapper(approach, r, lastPoint);
                        availableMissedApproaches.Add(missedApproach);
                    }
                }
            }
            // Only consecutive equal wrappers are collapsed; see RemoveMissedApproachDuplicates.
            RemoveMissedApproachDuplicates(availableMissedApproaches);
            return availableMissedApproaches;
        }

        /// <summary>
        /// Same airport checks as AllMissedApproaches, but keeps only missed approaches whose path
        /// ends at the first ATC route part, where a departure would begin.
        /// </summary>
        public IEnumerable<MissedApproachWrapper> AvaliableMissedApproaches(Route route)
        {
            var availableMissedApproaches = new List<MissedApproachWrapper>();
            if (route == null)
            {
                return availableMissedApproaches;
            }
            DepartureAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DepartureAirport); // should already be available from wrapper creation when configuring route
            DestinationAirport = m_Airports.FirstOrDefault(a => a.Identifier == route.DestinationAirport);
            if (DepartureAirport == null)
            {
                return availableMissedApproaches;
            }
            if (DestinationAirport == null)
            {
                return availableMissedApproaches;
            }
            var parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute); // could be more efficient if nav app provided list of parts
            if (!parts.Any())
            {
                return availableMissedApproaches;
            }
            availableMissedApproaches = PossibleMissedApproaches(parts.First());
            return availableMissedApproaches;
        }

        /// <summary>
        /// Drops null entries, then narrows by name and runway, then keeps SIDs whose parts end at
        /// SidPoint (or all, when forced) and whose path contains SidPoint.
        /// </summary>
        private List<ISidStarWrapper> PossibleSids(EAirport departureAirport, string departureRunwayIdentifier, string SidPoint, bool forceUseNamedSid, string sidName = null)
        {
            var temp = new List<ISidStarWrapper>();
            List<ISidStarWrapper> sidsAvailable = SidCollection.Where(s => s != null).ToList();
            if (sidName != null)
            {
                sidsAvailable = sidsAvailable.Where(s => s.Identifier == sidName).ToList();
            }
            if (!string.IsNullOrEmpty(departureRunwayIdentifier))
            {
                sidsAvailable = sidsAvailable.Where(s => s.RunwayIdentifier == departureRunwayIdentifier).ToList();
            }
            foreach (var sid in sidsAvailable.Where(s => forceUseNamedSid || s.HasPartsEndingAt(SidPoint)))
            {
                if (sid.Path != null && sid.Path.Any())
                {
                    if(sid.Path.Points.Any(p => p.Identifier == SidPoint))
                    {
                        temp.Add(sid);
                    }
                }
            }
            // Fallback when nothing matched: every remaining SID whose last part ends in manual
            // termination is returned, so a route whose first point is on no SID can still get
            // one.
            if (!temp.Any())
            {
                if (sidsAvailable.Any(s => s.IsLastPartManualTermination))
                {
                    temp.AddRange(sidsAvailable.Where(s => s.IsLastPartManualTermination));
                }
            }
            return temp;
        }

        /// <summary>
        /// Scans every missed-approach path at the departure airport and keeps those whose last
        /// point has the identifier depPoint.
        /// </summary>
        private List<MissedApproachWrapper> PossibleMissedApproaches(string depPoint)
        {
            var temp = new List<MissedApproachWrapper>();
            foreach (var approach in DepartureAirportApproaches)
            {
                foreach (var r in approach.RunwayConnections)
                {
                    var missedApproachPaths = approach.GetMissedApproachPaths(r);
                    foreach (var path in missedApproachPaths)
                    {
                        if (path == null || path.Count() == 0)
                        {
                            continue;
                        }
                        var lastPoint = path.LastPoint();
                        if (lastPoint.Identifier == depPoint)
                        {
                            var missedApproach = new MissedApproachWrapper(approach, r, lastPoint);
                            temp.Add(missedApproach);
                        }
                    }
                }
            }
            RemoveMissedApproachDuplicates(temp);
            return temp;
        }

        /// <summary>
        /// Removes an entry when it equals the one right after it, so only runs of adjacent
        /// duplicates collapse. Example: [A, A, B, B, B] gives indexes 0, 2, 3; removing 3, 2, 0
        /// leaves [A, B].
        /// </summary>
        private void RemoveMissedApproachDuplicates(List<MissedApproachWrapper> result)
        {
            if (result == null || !result.Any())
            {
                return;
            }
            var duplicateIndexes = new List<int>();
            for (var i = 0; i < result.Count - 1; i++)
            {
                var first = result[i];
                var second = result[i + 1];
                if (first.Equals(second))
                {
                    duplicateIndexes.Add(i);
                }
            }
            // Removing from the highest index down keeps the lower indexes still to be removed
            // valid.
            duplicateIndexes.Reverse();
            foreach (var index in duplicateIndexes)
            {
                result.RemoveAt(index);
            }
        }

        /// <summary>
        /// Procedure determination is used to verify what the select departure procedure should be used for in route assumption.
        /// </summary>
        /// <param name="parts">List of parts of the atc route</param>
        /// <returns>True if SID, false if not.</returns>
        private bool IsSid(List<string> parts)
        {
            // A route that starts with the DCT marker begins direct, so its first part can't be a
            // SID name.
            if (parts == null || !parts.Any() || parts.First() == Route.DCTString)
            {
                return false;
            }
            if (parts.Count() < 2)
            {
                return false;
            }
            var sidName = parts.First();
            var firstPointName = parts[1];
            // if first applicable point contains "/" part, remove to allow Regex to work
            if (parts.Any() && parts[1].IndexOf("/", StringComparison.Ordinal) > 0)
            {
                var temp = parts[1];
                firstPointName = temp.Substring(0, temp.IndexOf("/", StringComparison.Ordinal));
            }
            // A SID counts only when both its name and the trimmed next point match, e.g. ["SID1",
            // "FIXA/X1", ...] needs a SID1 whose path holds FIXA.
            foreach (var sid in SidCollection.Where(s => s.Identifier == sidName).ToList())
            {
                if (sid != null && sid.Path != null && sid.Path.Any())
                {
                    if(sid.Path.Points.Any(p => p.Identifier == firstPointName))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private bool DoesRouteContainStar(Route route)
        {
            if (route == null)
            {
                return false;
            }
            var parts = route.SplitAtcRouteIntoRouteParts(route.AtcRoute);
            return IsStar(parts);
        }

        /// <summary>
        /// Mirror of IsSid at the route's end: true only when the last part names a STAR whose path
        /// contains the part before it.
        /// </summary>
        private bool IsStar(List<string> parts)
        {
            if (parts == null || !parts.Any())
            {
                return false;
            }
            // A route ending in the DCT marker ends direct, so there is no trailing STAR name.
            if(parts.Any() && parts.Last() == Route.DCTString)
            {
                return false;
            }
            if (parts.Count() < 2)
            {
                return false;
            }

            var starName = parts.Last();
            var lastPointName = parts[parts.Count - 2];
            foreach (var star in StarCollection.Where(s => s != null).Where(s => s.Identifier == starName).ToList())
            {
                if (star.Path != null && star.Path.Any())
                {
                    if(star.Path.Points.Any(p => p.Identifier == lastPointName))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public EAirport DepartureAirport { get; set; }
        /// <summary>
        /// Loads the departure airport's approaches under the lock while the cache is null or
        /// empty; once the cache has entries it is returned as is, without a new repository call.
        /// </summary>
        private IEnumerable<ESIDSTAR> DepartureAirportApproaches
        {
            get
            {
                lock (m_DepartureAirportApproaches_LockObject)
                {
                    if (m_DepartureAirportApproaches == null || !m_DepartureAirportApproaches.Any())
                    {
                        if (DepartureAirport != null)
                        {
                            var newDepartureAirpotheApproaches = m_Repository.GetApproachListForAirport(DepartureAirport).ToList();
                            if (m_DepartureAirportApproaches == null)
                            {
                                m_DepartureAirportApproaches = newDepartureAirpotheApproaches;
                            }
                            else
                            {
                                // An existing but empty list is filled in place rather than
                                // replaced.
                                m_DepartureAirportApproaches.AddRange(newDepartureAirpotheApproaches);
                            }
                        }
                    }
                    return m_DepartureAirportApproaches;
                }
            }
        }

        public EAirport DestinationAirport { get; set; }

        /// <summary>
        /// An empty list counts as not initialized, so setting an empty collection still reports
        /// false.
        /// </summary>
        public bool HasSidCollectionBeenInitialized()
        {
            return SidCollection != null && SidCollection.Any();
        }

        public void SetSidCollection(List<ISidStarWrapper> sidCollection)
        {
            SidCollection = sidCollection;
        }

        public bool HasStarCollectionBeenInitialized()
        {
            return StarCollection != null && StarCollection.Any();
        }

        public void SetStarCollection(List<ISidStarWrapper> starCollection)
        {
            StarCollection = starCollection;
        }
        /// <summary>
        /// This method determines whether a call to get the approach collection is warranted.
        /// In instances where the approach collection hasn't been initialized, to get it might be an expensive method call
        /// so to avoid unnecessary calls that method can be used to see if one is needed.
        /// </summary>
        /// <returns></returns>
        public bool HasApproachCollectionBeenInitialized()
        {
            return GetApproachSpecifier(DestinationAirport).HasApproachCollectionBeenInitialized();
        }

        /// <summary>
        /// When the first wrapper's Airport is an EAirport, it becomes DestinationAirport before
        /// the specifier is fetched, so the specifier is given that airport along with the
        /// collection.
        /// </summary>
        public void SetApproachCollection(List<ISidStarWrapper> approachCollection)
        {
            if(approachCollection != null && approachCollection.Any())
            {
                if(approachCollection.First().Airport is EAirport airport)
                {
                    DestinationAirport = airport;
                }
            }
            GetApproachSpecifier(DestinationAirport).SetApproachCollection(approachCollection);
        }

        public List<ISidStarWrapper> SidCollection { get; private set; }
        public List<ISidStarWrapper> StarCollection { get; private set; }
        #endregion
    }
}
