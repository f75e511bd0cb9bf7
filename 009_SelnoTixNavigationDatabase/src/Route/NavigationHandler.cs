/*
 * Builds a Route from an ATC route string and two airport identifiers, choosing a SID for the
 * departure and a STAR with an approach for the destination according to a calculation
 * specification. CreateRoute reads the specification flags, then asks a ProcedureSpecifier for the
 * available procedures; one specifier is cached per departure-destination pair. It then picks
 * either the procedure named in the ATC route or the longest or shortest candidate. STAR selection
 * pairs each STAR with approaches for its runway, can cross-connect them and add approach enroute
 * transitions, then ranks the pairs by approach category and a combined distance. The Set and Has
 * methods preload or query the SID, STAR and approach collections on the same cached specifiers,
 * so they share state with CreateRoute through the ProcedureSpecifiers dictionary.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.NavigationDatabase.Route
{
    /// <summary>
    /// Keeps one ProcedureSpecifier per airport pair for the life of the handler, so repeated
    /// routes between the same airports reuse the same specifier and any collections set on it.
    /// </summary>
    public class NavigationHandler
    {
       
        #region Constructor

        /// <summary>
        /// The repository is stored without a null check and handed to every ProcedureSpecifier
        /// this handler creates later.
        /// </summary>
        public NavigationHandler(NavigationRepository repo)
        {
            m_Repository = repo;
            // Starts empty; entries appear only through GetProcedureSpecifier, which both
            // CreateRoute and the Set/Has methods call.
            ProcedureSpecifiers = new Dictionary<string, ProcedureSpecifier>();
        }

        #endregion Constructor

        #region Public Functions

        /// <summary>
        /// Fills Sid, Star and Approach only when a selection rule finds a candidate. With a null
        /// specification every flag stays false, so no procedure is assigned here, although
        /// available SIDs are still queried unless the route starts with the DCT marker.
        /// </summary>
        public Route CreateRoute(string atcRoute, string departureAirportIdentifier, string destinationAirportIdentifier, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            if (departureAirportIdentifier == null)
            {
                throw new ArgumentNullException("departureAirportIdentifier");
            }
            if (destinationAirportIdentifier == null)
            {
                throw new ArgumentNullException("destinationAirportIdentifier");
            }

            //Set default values
            bool shouldAddApproachEnrouteTransitionsToSTARList = false;
            // Defaults used without a specification: no forced names, empty runway identifiers,
            // and neither longest nor shortest selection.
            bool shouldAlwaysConnectApproachesToStars = false;
            bool forceUseNamedSid = false;
            bool forceUseNamedStar = false;
            string departureRunwayIdentifier = string.Empty;
            string destinationRunwayIdentifier = string.Empty;
            bool useLongestSIDSTAR = false;
            bool useShortestSIDSTAR = false;
            bool fullSIDSTARCalculation = false;

            // A null specification leaves every default above in place; otherwise all nine values
            // come from the specification.
            if (sidStarCalculationSpecification != null)
            {
                shouldAddApproachEnrouteTransitionsToSTARList = sidStarCalculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList;
                shouldAlwaysConnectApproachesToStars = sidStarCalculationSpecification.ShouldAlwaysConnectApproachesToStars;
                forceUseNamedSid = sidStarCalculationSpecification.ForceUseNamedSid;
                forceUseNamedStar = sidStarCalculationSpecification.ForceUseNamedStar;
                departureRunwayIdentifier = sidStarCalculationSpecification.DepartureRunwayIdentifier;
                destinationRunwayIdentifier = sidStarCalculationSpecification.DestinationRunwayIdentifier;
                useLongestSIDSTAR = sidStarCalculationSpecification.UseLongestSIDSTAR;
                useShortestSIDSTAR = sidStarCalculationSpecification.UseShortestSIDSTAR;
                fullSIDSTARCalculation = sidStarCalculationSpecification.FullSIDSTARCalculation;
            }

            // The force flags are stored on the Route as well as steering the choice between
            // SelectSpecific and the ranked selection below.
            Route result = new Route(atcRoute, departureAirportIdentifier, destinationAirportIdentifier)
            {
                ForceUseStarInATCRoute = forceUseNamedStar,
                ForceUseSidInATCRoute = forceUseNamedSid
            };


            // A route string that begins with the DCT marker gets no SID. The test is on the
            // trimmed string and is case-sensitive, unlike the upper-cased test in
            // SelectAllStarApproaches.
            if (!result.AtcRoute.Trim().StartsWith(Route.DCTString))
            {
                // The key comes from the Route's airport properties; departure "DEP" and
                // destination "DST" give "DEP-DST", which selects or creates the cached specifier.
                string procedureSpecifierKey = GetProcedureSpecifierkey(result.DepartureAirport, result.DestinationAirport);
                // Materialised once with ToList, so SelectSpecific and the fallback selection work
                // on the same candidate list.
                List<ISidStarWrapper> availableSids = GetProcedureSpecifier(procedureSpecifierKey).AvailableSids(result, departureRunwayIdentifier, noUseSids).ToList();

                if (forceUseNamedSid)
                {
                    // Picks the first available SID whose identifier appears anywhere in the ATC
                    // route text. If none does, Sid stays null and the fallback below runs.
                    result.Sid = SelectSpecific(result, availableSids);
                }

                // Also reached when forcing is off. Full calculation is treated like longest, and
                // longest wins when both longest and shortest are set. If neither is set, no SID
                // is chosen.
                if (result.Sid == null)
                {
                    if (useLongestSIDSTAR || fullSIDSTARCalculation)
                    {
                        result.Sid = SelectLongest(availableSids);
                    }
                    else
                    {
                        if (useShortestSIDSTAR)
                        {
                            result.Sid = SelectShortest(availableSids);
                        }
                    }
                }
            }
            // Mirrors the SID check: a route string ending with the DCT marker gets no STAR or
            // approach.
            if (!result.AtcRoute.Trim().EndsWith(Route.DCTString))
            {
                
                StarApproachWrapper starApproach = null;

                if (forceUseNamedStar)
                {
                    // SelectSpecificStarApproach never includes approach enroute transitions,
                    // whatever the specification says.
                    starApproach = SelectSpecificStarApproach(result, destinationRunwayIdentifier, noUseStars, shouldAlwaysConnectApproachesToStars);

                    if (starApproach != null)
                    {
                        result.Star = starApproach.Star;
                        result.Approach = starApproach.Approach;
                    }
                }

                // Same fallback order as for the SID: longest or full calculation first, then
                // shortest, otherwise nothing.
                if (starApproach == null)
                {
                    if (useLongestSIDSTAR || fullSIDSTARCalculation)
                    {
                        starApproach = SelectLongestStarApproach(result, destinationRunwayIdentifier, noUseStars, shouldAddApproachEnrouteTransitionsToSTARList, shouldAlwaysConnectApproachesToStars);

                        if (starApproach != null)
                        {
                            // Star and Approach are taken from one pair, so the approach always
                            // belongs to the chosen STAR candidate. Star may be null here when the
                            // winning pair came from an approach enroute transition.
                            result.Star = starApproach.Star;
                            result.Approach = starApproach.Approach;
                        }
                    }
                    else
                    {
                        if (useShortestSIDSTAR)
                        {
                            starApproach = SelectShortestStarApproach(result, destinationRunwayIdentifier, noUseStars, shouldAddApproachEnrouteTransitionsToSTARList, shouldAlwaysConnectApproachesToStars);

                            if (starApproach != null)
                            {
                                result.Star = starApproach.Star;
                                result.Approach = starApproach.Approach;
                            }
                        }
                    }
                }
                
            }
            return result;
        }

        /// <summary>
        /// A null procedure or runway gives false; otherwise this delegates to the string overload
        /// with the runway's identifier.
        /// </summary>
        public bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, ERunway runway)
        {
            if (sidStar == null || runway == null)
            {
                return false;
            }

            return IsSIDSTARValidForRunway(sidStar, runway.Identifier);
        }

        /// <summary>
        /// True when any runway connection of the procedure has exactly this identifier. The
        /// comparison is ordinal and case-sensitive, and a null or empty identifier gives false.
        /// </summary>
        public bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, string runwayIdentifier)
        {
            if (sidStar == null || string.IsNullOrEmpty(runwayIdentifier))
            {
                return false;
            }

            return sidStar.RunwayConnections.Any(r => r.Identifier == runwayIdentifier);
        }

        /// <summary>
        /// Plain concatenation, so "DEP" and "DST" give "DEP-DST". A null side becomes empty: null
        /// and "DST" give "-DST".
        /// </summary>
        public string GetProcedureSpecifierkey(string departureAirportICAO, string destinationAirportICAO)
        {
            return departureAirportICAO + "-" + destinationAirportICAO;
        }

        /// <summary>
        /// Creates and caches a ProcedureSpecifier for an unseen key, so it never returns null and
        /// all callers share one instance per key. DebuggerStepThrough makes the debugger step over
        /// it.
        /// </summary>
        [DebuggerStepThrough]
        public ProcedureSpecifier GetProcedureSpecifier(string procedureSpecifierKey)
        {
            if (!ProcedureSpecifiers.ContainsKey(procedureSpecifierKey))
            {
                ProcedureSpecifiers.Add(procedureSpecifierKey, new ProcedureSpecifier(m_Repository));
            }
            return ProcedureSpecifiers[procedureSpecifierKey];
        }

        /// <summary>
        /// Prefers candidates not marked BYATC and falls back to BYATC ones only when no other
        /// exists. Within the chosen group the lowest ApproachCategory wins, then the shortest
        /// Distance. Example: non-BYATC entries of one category with distances 30 and 45 give 30.
        /// Empty input gives null.
        /// </summary>
        private ISidStarWrapper SelectShortest(IEnumerable<ISidStarWrapper> sidstar)
        {
            if (sidstar.Where(s => s.ATCOnly != ByATCType.BYATC).Any())
            {
                return sidstar.Where(s => s.ATCOnly != ByATCType.BYATC).OrderBy(s => s.ApproachCategory).ThenBy(s => s.Distance).FirstOrDefault();
            }
            else
            {
                return sidstar.Where(s => s.ATCOnly == ByATCType.BYATC).OrderBy(s => s.ApproachCategory).ThenBy(s => s.Distance).FirstOrDefault();
            }
        }

        /// <summary>
        /// Same grouping and category order as SelectShortest, but category ties go to the greatest
        /// Distance, so the 30 and 45 example gives 45.
        /// </summary>
        private ISidStarWrapper SelectLongest(IEnumerable<ISidStarWrapper> sidstar)
        {
            if (sidstar.Where(s => s.ATCOnly != ByATCType.BYATC).Any())
            {
                return sidstar.Where(s => s.ATCOnly != ByATCType.BYATC).OrderBy(s => s.ApproachCategory).ThenByDescending(s => s.Distance).FirstOrDefault();
            }
            else
            {
                return sidstar.Where(s => s.ATCOnly == ByATCType.BYATC).OrderBy(s => s.ApproachCategory).ThenByDescending(s => s.Distance).FirstOrDefault();
            }
        }

        /// <summary>
        /// Returns the first candidate, in list order, whose Identifier is a substring of the ATC
        /// route. No BYATC or distance ranking is applied, and a null route gives null.
        /// </summary>
        private ISidStarWrapper SelectSpecific(Route route, IEnumerable<ISidStarWrapper> sidstar)
        {
            if (route == null)
            {
                return null;
            }

            string routeString = route.AtcRoute;

            return sidstar.FirstOrDefault(s => routeString.Contains(s.Identifier));
        }

        /// <summary>
        /// Builds all STAR-approach pairs, then keeps pairs with no STAR or with a non-BYATC STAR;
        /// BYATC STAR pairs are used only when none of those exist. Ranking is by approach
        /// category, with a missing approach counting as FULLAPPROACH, then by the longest combined
        /// distance from CalculateStarApproachDistance.
        /// </summary>
        private StarApproachWrapper SelectLongestStarApproach(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool shouldAddApproachEnrouteTransitionsToSTARList, bool shouldAlwaysConnectApproachesToStars)
        {
            IEnumerable<StarApproachWrapper> starApproaches = SelectAllStarApproaches(route, destinationRunwayIdentifier, noUseStars, shouldAddApproachEnrouteTransitionsToSTARList, shouldAlwaysConnectApproachesToStars);

            if (starApproaches == null)
            {
                return null;
            }

            StarApproachWrapper starApproach = null;

            // When this holds, no pair has a null Star, so the filter below in effect keeps only
            // BYATC STAR pairs. An empty list also lands here and yields null.
            if (!starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly != ByATCType.BYATC).Any())
            {
                //Sort by ApproachCategory and Distance
                starApproach = starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly == ByATCType.BYATC).OrderBy(sa => (sa.Approach == null ? ApproachCategory.FULLAPPROACH : sa.Approach.ApproachCategory)).ThenByDescending(sa => CalculateStarApproachDistance(sa)).FirstOrDefault();
            }
            else
            {
                //Sort by ApproachCategory and Distance
                starApproach = starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly != ByATCType.BYATC).OrderBy(sa => (sa.Approach == null ? ApproachCategory.FULLAPPROACH : sa.Approach.ApproachCategory)).ThenByDescending(sa => CalculateStarApproachDistance(sa)).FirstOrDefault();
            }

            return starApproach;
        }

        /// <summary>
        /// Mirror of SelectLongestStarApproach with ascending combined distance, so among pairs of
        /// equal category the shortest STAR-plus-approach wins.
        /// </summary>
        private StarApproachWrapper SelectShortestStarApproach(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool shouldAddApproachEnrouteTransitionsToSTARList, bool shouldAlwaysConnectApproachesToStars)
        {
            IEnumerable<StarApproachWrapper> starApproaches = SelectAllStarApproaches(route, destinationRunwayIdentifier, noUseStars, shouldAddApproachEnrouteTransitionsToSTARList, shouldAlwaysConnectApproachesToStars);

            if (starApproaches == null)
            {
                return null;
            }

            StarApproachWrapper starApproach = null;

            if (!starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly != ByATCType.BYATC).Any())
            {
                //Sort by ApproachCategory and Distance
                starApproach = starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly == ByATCType.BYATC).OrderBy(sa => (sa.Approach == null ? ApproachCategory.FULLAPPROACH : sa.Approach.ApproachCategory)).ThenBy(sa => CalculateStarApproachDistance(sa)).FirstOrDefault();
            }
            else
            {
                //Sort by ApproachCategory and Distance
                starApproach = starApproaches.Where(sa => sa.Star == null || sa.Star.ATCOnly != ByATCType.BYATC).OrderBy(sa => (sa.Approach == null ? ApproachCategory.FULLAPPROACH : sa.Approach.ApproachCategory)).ThenBy(sa => CalculateStarApproachDistance(sa)).FirstOrDefault();
            }

            return starApproach;
        }

        /// <summary>
        /// Returns null for a null route or a route ending with the DCT marker, checked
        /// upper-cased. Otherwise the list may hold STAR-only pairs, STAR-approach pairs and, when
        /// requested, approach-only pairs with a null Star.
        /// </summary>
        private IEnumerable<StarApproachWrapper> SelectAllStarApproaches(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool shouldAddApproachEnrouteTransitionsToSTARList, bool shouldAlwaysConnectApproachesToStars)
        {
            if (route == null)
            {
                return null;
            }

            if (route.AtcRoute.ToUpperInvariant().Trim().EndsWith(Route.DCTString))
            {
                return null;
            }

            string procedureSpecifierKey = GetProcedureSpecifierkey(route.DepartureAirport, route.DestinationAirport);
            List<StarApproachWrapper> starApproachList = GetAvailableStarApproaches(route, destinationRunwayIdentifier, procedureSpecifierKey, noUseStars, shouldAlwaysConnectApproachesToStars).ToList();

            // Only when no STAR has a same-runway approach is every STAR paired with every
            // approach for the destination runway, regardless of connection. If any STAR already
            // has an approach, or no approach is found, the list is left as built.
            if (shouldAlwaysConnectApproachesToStars)
            {
                if (starApproachList.All(sa => sa.Approach == null))
                {
                    List<StarApproachWrapper> connectedStars = new List<StarApproachWrapper>();

                    foreach (StarApproachWrapper sas in starApproachList)
                    {
                        // This query passes no STAR and true, and none of its arguments depend on
                        // the current STAR, so every STAR is paired with approaches from the same
                        // query.
                        List<ISidStarWrapper> availableApproaches = GetProcedureSpecifier(procedureSpecifierKey).AvailableApproaches(route, destinationRunwayIdentifier, null, true).ToList();

                        if (availableApproaches.Any())
                        {
                            foreach (ISidStarWrapper approach in availableApproaches)
                            {
                                if (approach == null)
                                {
                                    continue;
                                }

                                // Approaches with an empty path are never paired, which also keeps
                                // them away from the first-point lookup in
                                // CalculateStarApproachDistance.
                                if (!approach.Path.Any())
                                {
                                    continue;
                                }

                                connectedStars.Add(new StarApproachWrapper(sas.Star, approach));
                            }
                        }
                    }

                    if (connectedStars != null && connectedStars.Any())
                    {
                        // Runs only when at least one pair was built. If no approach qualified,
                        // the STAR-only entries stay, so a STAR can still be chosen. Otherwise the
                        // STAR-only entries replaced by the new pairs are removed next.
                        starApproachList.AddRange(connectedStars);

                        //Remove all star aproaches with star and without an approach
                        starApproachList.RemoveAll(sa => sa.Star != null && sa.Approach == null);
                    }
                }
            }

            // Approach-only pairs have a null Star. The ranking methods count a null Star as not
            // BYATC, so these pairs stay in the preferred group.
            if (shouldAddApproachEnrouteTransitionsToSTARList)
            {
                //We add approaches enroute transitions as if they are stars without connection to any star. They will connect themselves
                //or possibly not connect at all.
                starApproachList.AddRange(GetProcedureSpecifier(procedureSpecifierKey).AvailableApproachesFromEnroutePoint(route, destinationRunwayIdentifier).Select(enrAppTrans => new StarApproachWrapper(null, enrAppTrans)));
            }

            return starApproachList;
        }

        /// <summary>
        /// Each non-null STAR is paired with its approaches that share its RunwayIdentifier and
        /// have a non-empty path. A STAR with no same-runway approach is added once with a null
        /// approach. If every same-runway approach has an empty path, that STAR gets no entry at
        /// all.
        /// </summary>
        private IEnumerable<StarApproachWrapper> GetAvailableStarApproaches(Route route, string destinationRunwayIdentifier, string procedureSpecifierKey, Dictionary<string, List<string>> noUseStars, bool shouldAlwaysConnectApproachesToStars)
        {
            List<StarApproachWrapper> starApproachList = new List<StarApproachWrapper>();

            foreach (ISidStarWrapper star in GetProcedureSpecifier(procedureSpecifierKey).AvailableStars(route, destinationRunwayIdentifier, noUseStars).ToList())
            {
                if (star != null)
                {
                    List<ISidStarWrapper> availableApproaches = GetProcedureSpecifier(procedureSpecifierKey).AvailableApproaches(route, destinationRunwayIdentifier, star, shouldAlwaysConnectApproachesToStars).ToList();

                    if (availableApproaches.Any(a => a.RunwayIdentifier == star.RunwayIdentifier))
                    {
                        foreach (ISidStarWrapper approach in availableApproaches.Where(a => a.RunwayIdentifier == star.RunwayIdentifier))
                        {
                            if (approach == null)
                            {
                                continue;
                            }

                            if (!approach.Path.Any())
                            {
                                continue;
                            }

                            starApproachList.Add(new StarApproachWrapper(star, approach));
                        }
                    }
                    else
                    {
                        starApproachList.Add(new StarApproachWrapper(star, null));
                    }
                }
            }

            return starApproachList;
        }

        /// <summary>
        /// Returns the combined length of a pair. A null pair is zero, and a lone STAR or lone
        /// approach uses its own Distance. An unconnected pair uses the STAR's non-connected
        /// calculation. A connected pair adds the STAR distance up to the approach's first point to
        /// the approach Distance: 40 to that fix plus an approach of 15 gives 55.
        /// </summary>
        private ASLength CalculateStarApproachDistance(StarApproachWrapper sa)
        {
            if (sa == null)
            {
                return ASLength.Zero;
            }

            if (sa.Approach == null)
            {
                return sa.Star.Distance;
            }

            if (sa.Star == null)
            {
                return sa.Approach.Distance;
            }

            if (!sa.Star.IsStarConnectedToApproach(sa.Approach))
            {
                return sa.Star.CalculateNonConnectedStarApproachDistance(sa.Approach);
            }

            return sa.Star.DistanceToApproachFix(sa.Approach.Path.FirstPoint()) + sa.Approach.Distance;
        }

        /// <summary>
        /// Serves forced STAR names. Approach enroute transitions are left out, a pair is kept only
        /// when its STAR identifier appears in the ATC route text, and no BYATC preference applies.
        /// Ranking is by approach category, then the longest combined distance. No match gives
        /// null, and CreateRoute then falls back to ranked selection.
        /// </summary>
        private StarApproachWrapper SelectSpecificStarApproach(Route route, string destinationRunwayIdentifier, Dictionary<string, List<string>> noUseStars, bool shouldAlwaysConnectApproachesToStars)
        {
            if (route == null)
            {
                return null;
            }

            if (route.AtcRoute.ToUpperInvariant().Trim().EndsWith(Route.DCTString))
            {
                return null;
            }

            // Fixed to false, so approach-only pairs, which have no STAR identifier to match, are
            // never built on this path.
            bool shouldAddApproachEnrouteTransitionsToSTARList = false;
            IEnumerable<StarApproachWrapper> starApproaches = SelectAllStarApproaches(route, destinationRunwayIdentifier, noUseStars, shouldAddApproachEnrouteTransitionsToSTARList, shouldAlwaysConnectApproachesToStars);

            if(starApproaches == null)
            {
                return null;
            }

            return starApproaches.Where(sa => sa.Star != null && route.AtcRoute.Contains(sa.Star.Identifier)).OrderBy(sa => (sa.Approach == null ? ApproachCategory.FULLAPPROACH : sa.Approach.ApproachCategory)).ThenByDescending(sa => CalculateStarApproachDistance(sa)).FirstOrDefault();
        }

        /// <summary>
        /// Returns null for a null or empty list. With a last route point given, approaches whose
        /// EnroutePointIdentifier equals it are tried first; if none match, or no point is given,
        /// all approaches are ranked. Ranking is lowest ApproachCategory, then longest Distance by
        /// default, or shortest when shouldTakeLongest is false. Example: matching approaches of
        /// one category with 12 and 20 give 20 by default.
        /// </summary>
        public ISidStarWrapper GetSingleApproach(IEnumerable<ISidStarWrapper> availableApproaches, string lastRoutePointId = "", bool shouldTakeLongest = true)
        {
            ISidStarWrapper approach = null;

            if(availableApproaches == null || !availableApproaches.Any())
            {
                return approach;
            }

            if (!string.IsNullOrEmpty(lastRoutePointId))
            {
                if(shouldTakeLongest)
                {
                    approach = availableApproaches.Where(s => s.EnroutePointIdentifier == lastRoutePointId).OrderBy(a => a.ApproachCategory).ThenByDescending(s => s.Distance).FirstOrDefault();
                }
                else
                {
                    approach = availableApproaches.Where(s => s.EnroutePointIdentifier == lastRoutePointId).OrderBy(a => a.ApproachCategory).ThenBy(s => s.Distance).FirstOrDefault();
                }
            }
          
            if (approach == null)
            {
                if (shouldTakeLongest)
                {
                    approach = availableApproaches.OrderBy(a => a.ApproachCategory).ThenByDescending(a => a.Distance).FirstOrDefault();
                }
                else
                {
                    approach = availableApproaches.OrderBy(a => a.ApproachCategory).ThenBy(s => s.Distance).FirstOrDefault();
                }
            }
            
            return approach;
        }
               
        /// <summary>
        /// Passes straight through to the repository.
        /// </summary>
        public string GetNavigationDatabaseProductionToolVersion()
        {
            return m_Repository.ProductionToolVersion();
        }
        /// <summary>
        /// A null airport becomes a null identifier, which the key turns into an empty side, such
        /// as "-DST".
        /// </summary>
        public bool HasSidCollectionBeenInitialized(IAirport departureAirport, IAirport destinationAirport)
        {
            return HasSidCollectionBeenInitialized(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null);
        }

        public void SetSidCollection(IAirport departureAirport, IAirport destinationAirport, List<ISidStarWrapper> sidCollection)
        {
            SetSidCollection(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null, sidCollection);
        }

        /// <summary>
        /// The query goes through GetProcedureSpecifier, so an unseen pair gets a new empty
        /// specifier cached as a side effect before the answer is read from it.
        /// </summary>
        public bool HasSidCollectionBeenInitialized(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            ProcedureSpecifier procSpec = GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier));

            return procSpec != null && procSpec.HasSidCollectionBeenInitialized();
        }

        /// <summary>
        /// Stores the collection on the pair's specifier, creating that specifier first if the key
        /// is new.
        /// </summary>
        public void SetSidCollection(string departureAirportIdentifier, string destinationAirportIdentifier, List<ISidStarWrapper> sidCollection)
        {
           GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).SetSidCollection(sidCollection);
        }

        public bool HasStarCollectionBeenInitialized(IAirport departureAirport, IAirport destinationAirport)
        {
            return HasStarCollectionBeenInitialized(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null);
        }

        public void SetStarCollection(IAirport departureAirport, IAirport destinationAirport, List<ISidStarWrapper> starCollection)
        {
            SetStarCollection(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null, starCollection);
        }

        /// <summary>
        /// Like the SID query, this creates and caches a specifier for an unseen pair before asking
        /// it.
        /// </summary>
        public bool HasStarCollectionBeenInitialized(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            ProcedureSpecifier procSpec = GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier));

            return procSpec != null && procSpec.HasStarCollectionBeenInitialized();
        }

        /// <summary>
        /// Stores the STAR collection on the pair's specifier, creating it if needed.
        /// </summary>
        public void SetStarCollection(string departureAirportIdentifier, string destinationAirportIdentifier, List<ISidStarWrapper> starCollection)
        {
            GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).SetStarCollection(starCollection);
        }

        public bool HasApproachCollectionBeenInitialized(IAirport departureAirport, IAirport destinationAirport)
        {
            return HasApproachCollectionBeenInitialized(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null);
        }

        public void SetApproachCollection(IAirport departureAirport, IAirport destinationAirport, List<ISidStarWrapper> approachCollection)
        {
            SetApproachCollection(departureAirport != null ? departureAirport.Identifier : null, destinationAirport != null ? destinationAirport.Identifier : null, approachCollection);
        }

        /// <summary>
        /// Like the other queries, this creates and caches a specifier for an unseen pair before
        /// asking it.
        /// </summary>
        public bool HasApproachCollectionBeenInitialized(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            ProcedureSpecifier procSpec = GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier));

            return procSpec != null && procSpec.HasApproachCollectionBeenInitialized();
        }

        /// <summary>
        /// Stores the approach collection on the pair's specifier, creating it if needed.
        /// </summary>
        public void SetApproachCollection(string departureAirportIdentifier, string destinationAirportIdentifier, List<ISidStarWrapper> approachCollection)
        {
            GetProcedureSpecifier(GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).SetApproachCollection(approachCollection);
        }

        #endregion Public Functions

        #region Variables
        /// <summary>
        /// Shared by every ProcedureSpecifier this handler creates.
        /// </summary>
        private NavigationRepository m_Repository;
        /// <summary>
        /// Static, so one logger serves all handler instances.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(NavigationHandler));

        #endregion Variables

        #region Properties

        /// <summary>
        /// Keyed by the strings from GetProcedureSpecifierkey. The getter is public, so callers can
        /// read or alter the cache directly.
        /// </summary>
        public Dictionary<string, ProcedureSpecifier> ProcedureSpecifiers { get; private set; }

        #endregion Properties
    }
}
