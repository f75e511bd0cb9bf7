/*
 * Serves a route's navigation data from the navigation database: SID, STAR and approach lists per
 * airport, checks of whether an ATC route string resolves to a SID or STAR part, and route
 * creation. SID and STAR lookups take a per-airport no-use map from what SetNoUseSids and
 * SetNoUseStars stored, so those setters must run first for the exclusions to apply. The
 * Get*Collection methods build, deduplicate and adjust procedure wrappers once per airport
 * identifier and cache them. The Set*Collection methods then push the cached wrappers into the
 * navigation handler. The navigation manager is fetched again on each use for the current
 * departure time, but the caches stay as first built for the life of the instance.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using ConfigurationUtilities;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteNavigationData
{
    internal class FlightRouteNavigationData : IFlightRouteNavigationData
    {
        #region Properties

        /// <summary>
        /// Evaluated on every access, so each call asks the accessor for the manager matching the
        /// current _departureTime; a ChangeDepartureTime call takes effect on the next use.
        /// </summary>
        private NavigationManager _navigationManager => NavigationDataManagerAccessor.Instance(_departureTime, true);

        IUser _user;
        private DateTime _departureTime;

        /// <summary>
        /// Outer key is the airport identifier read by GetNoUseSidsForAirport; the inner map is
        /// handed to the repository unchanged. Null until SetNoUseSids runs.
        /// </summary>
        private Dictionary<string, Dictionary<string, List<string>>> m_NoUseSids;
        private Dictionary<string, Dictionary<string, List<string>>> m_NoUseStars;

        /// <summary>
        /// Per-airport caches keyed by airport identifier, filled lazily by the matching
        /// Get*Collection method and never removed here.
        /// </summary>
        private Dictionary<string, ESIDCollection> m_SIDCollections;
        private Dictionary<string, ESTARCollection> m_STARCollections;
        private Dictionary<string, EApproachCollection> m_ApproachCollections;

        #endregion Properties

        #region Navigation mehods

        /// <summary>
        /// Reads the user's configuration on every access rather than caching the flag, so
        /// configuration changes are seen on the next read.
        /// </summary>
        public bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARs
        {
            get
            {
                return ConfigurationHelper.GetConfiguration(_user).Features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            }
        }

        public bool ShouldAlwaysConnectApproachesToStars
        {
            get
            {
                return ConfigurationHelper.GetConfiguration(_user).Features.ShouldAlwaysConnectApproachesToStarsBool;
            }
        }

        /// <summary>
        /// Only replaces the time used by _navigationManager; collections already held in the three
        /// caches are not rebuilt for the new time.
        /// </summary>
        public void ChangeDepartureTime(DateTime departureTime)
        {
            _departureTime = departureTime;
        }

        /// <summary>
        /// Excluded SIDs come from the stored no-use map; an airport without an entry gets an empty
        /// map, so nothing is excluded. The result is copied into a new list.
        /// </summary>
        public List<ESIDSTAR> GetSIDsAndMissedApproachesForAirport(string airportIcaoCode)
        {
            var noUseSids = GetNoUseSidsForAirport(airportIcaoCode);
            return _navigationManager.Repository.GetSIDListForAirport(airportIcaoCode, noUseSids, true, "").ToList();
        }

        /// <summary>
        /// Same flow as the SID lookup but with the stored no-use STAR map, and without the boolean
        /// argument the SID call passes.
        /// </summary>
        public List<ESIDSTAR> GetSTARsForAirport(string airportIcaoCode)
        {
            var noUseStars = GetNoUseStarsForAirport(airportIcaoCode);
            return _navigationManager.Repository.GetSTARListForAirport(airportIcaoCode, noUseStars, "").ToList();
        }

        public bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, ERunway runway)
        {
            return _navigationManager.IsSIDSTARValidForRunway(sidStar, runway);
        }

        #endregion Navigation mehods

        #region Constructors

        /// <summary>
        /// The no-use maps stay null here; GetNoUseSidsForAirport and GetNoUseStarsForAirport treat
        /// null as "nothing excluded".
        /// </summary>
        internal FlightRouteNavigationData(IUser user, DateTime departureTime)
        {
            _user = user;
            _departureTime = departureTime;

            m_SIDCollections = new Dictionary<string, ESIDCollection>();
            m_STARCollections = new Dictionary<string, ESTARCollection>();
            m_ApproachCollections = new Dictionary<string, EApproachCollection>();
        }

        #endregion Constructors

        #region Setups

        /// <summary>
        /// Stores the caller's dictionary reference, so later edits by the caller are seen by
        /// lookups; SID collections already cached keep their old exclusions.
        /// </summary>
        public void SetNoUseSids(Dictionary<string, Dictionary<string, List<string>>> noUseSids)
        {
            m_NoUseSids = noUseSids;
        }

        public void SetNoUseStars(Dictionary<string, Dictionary<string, List<string>>> noUseStars)
        {
            m_NoUseStars = noUseStars;
        }

        /// <summary>
        /// Uses the no-use maps passed in, not the stored ones; a null airport throws when its
        /// Identifier is read.
        /// </summary>
        public global::SelnoTix.NavigationDatabase.Route.Route CreateRoute(string atcRoute, IAirport departureAirport, IAirport destinationAirport, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            return _navigationManager.CreateRoute(atcRoute, departureAirport.Identifier, destinationAirport.Identifier, noUseSids, noUseStars, sidStarCalculationSpecification);
        }
        #endregion Setups

        #region Other methods

        /// <summary>
        /// Converts the route text with a lighter specification (full SID/STAR calculation off,
        /// static SID/STAR distance on) and returns true only if the converted route has a STAR
        /// part. Any exception from conversion is logged at debug level and leaves route null, so a
        /// route that fails to convert yields false.
        /// </summary>
        public bool DoesATCRouteItemsContainSTAR(EFlightRoute flightRoute)
        {
            // Outside the try block, so a null flightRoute or ATCRouteItems throws to the caller
            // instead of returning false.
            string atcRoute = flightRoute.ATCRouteItems.ToString();

            global::SelnoTix.NavigationDatabase.Route.Route route = null;
            try
            {
                // The default specification is adjusted here because only the presence of a STAR
                // part is needed, not a full calculation.
                IESIDSTARCalculationSpecification calculationSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                calculationSpecification.FullSIDSTARCalculation = false;
                calculationSpecification.UseStaticSIDSTARDistance = true;
                route = NewNavConversionMethods.ConvertRoute(
                    this._navigationManager,
                    atcRoute,
                    flightRoute.DepartureAirport.Airport,
                    flightRoute.DestinationAirport.Airport,
                    GetNoUseSidsForAirport(flightRoute.DepartureAirport.Airport.Identifier),
                    GetNoUseStarsForAirport(flightRoute.DestinationAirport.Airport.Identifier),
                    calculationSpecification);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteNavigationData)).Debug("Error while converting route using the NavigationDatabase NavigationDataManagerAccessor." + Environment.NewLine + e.ToString());
            }
            
            // The null-conditional covers a failed conversion: route stays null and the result is
            // false.
            var hasSTARRoutePart = (route?.Star != null);
            return hasSTARRoutePart;
        }
        /// <summary>
        /// Same check as DoesATCRouteItemsContainSTAR but with the route text and airports passed
        /// directly. Reading a null airport's Identifier happens inside the try, so that exception
        /// is also logged and the method returns false.
        /// </summary>
        public bool DoesATCRouteContainSTAR(string atcRoute, IAirport departureAirport, IAirport destinationAirport)
        {
            global::SelnoTix.NavigationDatabase.Route.Route route = null;
            try
            {
                IESIDSTARCalculationSpecification calculationSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                calculationSpecification.FullSIDSTARCalculation = false;
                calculationSpecification.UseStaticSIDSTARDistance = true;
                route = NewNavConversionMethods.ConvertRoute(
                    this._navigationManager,
                    atcRoute,
                    departureAirport,
                    destinationAirport,
                    GetNoUseSidsForAirport(departureAirport.Identifier),
                    GetNoUseStarsForAirport(destinationAirport.Identifier),
                    calculationSpecification);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteNavigationData)).Debug("Error while converting route using the NavigationDatabase NavigationDataManagerAccessor." + Environment.NewLine + e.ToString());
            }
            var hasSTARRoutePart = (route?.Star != null);
            return hasSTARRoutePart;
        }

        /// <summary>
        /// SID counterpart of DoesATCRouteContainSTAR: same conversion and error handling, but
        /// tests route.Sid; a null airport or failed conversion gives false.
        /// </summary>
        public bool DoesATCRouteContainSID(string atcRoute, IAirport departureAirport, IAirport destinationAirport)
        {
            global::SelnoTix.NavigationDatabase.Route.Route route = null;
            try
            {
                IESIDSTARCalculationSpecification calculationSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                calculationSpecification.FullSIDSTARCalculation = false;
                calculationSpecification.UseStaticSIDSTARDistance = true;
                route = NewNavConversionMethods.ConvertRoute(
                    this._navigationManager,
                    atcRoute,
                    departureAirport,
                    destinationAirport,
                    GetNoUseSidsForAirport(departureAirport.Identifier),
                    GetNoUseStarsForAirport(destinationAirport.Identifier),
                    calculationSpecification);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteNavigationData)).Debug("Error while converting route using the NavigationDatabase NavigationDataManagerAccessor." + Environment.NewLine + e.ToString());
            }
            var hasSidRoutePart = ( route?.Sid != null );
            return hasSidRoutePart;
        }
        /// <summary>
        /// SID counterpart of DoesATCRouteItemsContainSTAR; reading ATCRouteItems before the try
        /// means a null flight route or item list throws instead of returning false.
        /// </summary>
        public bool DoesATCRouteItemsContainSID(EFlightRoute flightRoute)
        {
            string atcRoute = flightRoute.ATCRouteItems.ToString();

            global::SelnoTix.NavigationDatabase.Route.Route route = null;
            try
            {
                
                IESIDSTARCalculationSpecification calculationSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                calculationSpecification.FullSIDSTARCalculation = false;
                calculationSpecification.UseStaticSIDSTARDistance = true;
                route = NewNavConversionMethods.ConvertRoute(
                    this._navigationManager,
                    atcRoute,
                    flightRoute.DepartureAirport.Airport,
                    flightRoute.DestinationAirport.Airport,
                    GetNoUseSidsForAirport(flightRoute.DepartureAirport.Airport.Identifier),
                    GetNoUseStarsForAirport(flightRoute.DestinationAirport.Airport.Identifier),
                    calculationSpecification);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteNavigationData)).Debug("Error while converting route using the NavigationDatabase NavigationDataManagerAccessor." + Environment.NewLine + e.ToString());
            }

            var hasSidRoutePart = (route?.Sid != null);
            return hasSidRoutePart;
        }

        /// <summary>
        /// Pushes the departure airport's cached SID wrappers into the navigation handler; it
        /// quietly does nothing when the manager or handler is missing, or when no collection can
        /// be built (for example a null departure airport).
        /// </summary>
        public void SetSidCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            if (_navigationManager == null || _navigationManager.NavigationHandler == null)
            {
                return;
            }

            var sidCollection = GetSIDCollection(departureAirport);

            if (sidCollection == null || sidCollection.SIDCollection == null)
            {
                return;
            }

            // The destination may be null here and is then passed on as a null identifier.
            _navigationManager.NavigationHandler.SetSidCollection(departureAirport?.Identifier, destinationAirport?.Identifier, sidCollection.SIDCollection);
        }

        /// <summary>
        /// Builds the SID collection for an airport on first request and returns the cached one
        /// afterwards; a null airport returns null without touching the cache.
        /// </summary>
        public ESIDCollection GetSIDCollection(IAirport departureAirport)
        {
            ESIDCollection sidCollection = null;

            if (departureAirport == null)
            {
                return sidCollection;
            }

            if (!m_SIDCollections.ContainsKey(departureAirport.Identifier))
            {
                Dictionary<string, ISidStarWrapper> distinctSids = new Dictionary<string, ISidStarWrapper>();

                var noUseSids = GetNoUseSidsForAirport(departureAirport.Identifier);
                // The SID list is filtered by the airport's no-use map and deduplicated below.
                var sids = this._navigationManager.Repository.GetSIDListForAirport(departureAirport.Identifier, noUseSids, false, "");
                // Select is used only for its side effect of filling distinctSids; the ToList
                // calls force LINQ's deferred evaluation, and without them the lambdas would never
                // run and the collection would stay empty.
                sids.Select(s =>
                {
                    s.GetAllSidStarWrappers().Select(w =>
                    {
                        // Dedup key is identifier, dash, runway, plus the path's last point and
                        // count when the path has points. Example: identifier "ABC1", runway "09",
                        // last point "XYZ", count 5 give "ABC1-09XYZ5". The first wrapper seen
                        // with a key is kept and later ones are dropped.
                        var comparer = w.Identifier + "-" + w.RunwayIdentifier;

                        if (w.Path != null && w.Path.Points.Any())
                        {
                            comparer += w.Path.LastPoint().Identifier + w.Path.Count().ToString();
                        }

                        if (!distinctSids.ContainsKey(comparer))
                        {
                            distinctSids.Add(comparer, w);
                        }

                        return w;

                    }).ToList();

                    return s;

                }).ToList();

                var result = new ESIDCollection
                {
                    AirportICAO = departureAirport.Identifier,
                    SIDCollection = distinctSids.Values.ToList()
                };

                // Distances are applied before caching, so every later caller of this airport's
                // collection sees the adjusted wrappers.
                ApplyAdditionalDistances(result, _user);

                m_SIDCollections.Add(departureAirport.Identifier, result);
            }

            if (m_SIDCollections.ContainsKey(departureAirport.Identifier))
            {
                sidCollection = m_SIDCollections[departureAirport.Identifier];
            }

            return sidCollection;
        }

        /// <summary>
        /// Same guard-and-push flow as SetSidCollection, using the destination airport's STAR
        /// collection.
        /// </summary>
        public void SetStarCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            if (
                _navigationManager == null ||
                _navigationManager.NavigationHandler == null)
            {
                return;
            }

            var starCollection = GetSTARCollection(destinationAirport);

            if (starCollection == null || starCollection.STARCollection == null)
            {
                return;
            }

            _navigationManager.NavigationHandler.SetStarCollection(departureAirport?.Identifier, destinationAirport?.Identifier, starCollection.STARCollection);
        }

        /// <summary>
        /// Like GetSIDCollection, but keyed by destination airport, with approach-type entries
        /// removed from the STAR list and the dedup key built from the path's first point instead
        /// of the last.
        /// </summary>
        public ESTARCollection GetSTARCollection(IAirport destinationAirport)
        {
            ESTARCollection starCollection = null;

            if (destinationAirport == null)
            {
                return starCollection;
            }

            if (!m_STARCollections.ContainsKey(destinationAirport.Identifier))
            {
                Dictionary<string, ISidStarWrapper> distinctStars = new Dictionary<string, ISidStarWrapper>();

                var noUseStars = GetNoUseStarsForAirport(destinationAirport.Identifier);
                var stars = this._navigationManager.Repository.GetSTARListForAirport(destinationAirport.Identifier, noUseStars, "");
                // Entries of type Approach are excluded here; approaches are collected separately
                // by GetApproachCollection.
                stars.Where(s => s.Type != ESIDSTAR.SIDSTARType.Approach).ToList().Select(s =>
                {
                    s.GetAllSidStarWrappers().Select(w =>
                    {
                        var comparer = w.Identifier + "-" + w.RunwayIdentifier;

                        if (w.Path != null && w.Path.Points.Any())
                        {
                            // Example: identifier "STR2", runway "27", first point "ABC", count 4
                            // give "STR2-27ABC4".
                            comparer += w.Path.FirstPoint().Identifier + w.Path.Count().ToString();
                        }

                        if (!distinctStars.ContainsKey(comparer))
                        {
                            distinctStars.Add(comparer, w);
                        }

                        return w;

                    }).ToList();

                    return s;

                }).ToList();

                var result = new ESTARCollection
                {
                    AirportICAO = destinationAirport.Identifier,
                    STARCollection = distinctStars.Values.ToList()
                };

                ApplyAdditionalDistances(result, _user);

                m_STARCollections.Add(destinationAirport.Identifier, result);
            }

            if (m_STARCollections.ContainsKey(destinationAirport.Identifier))
            {
                starCollection = m_STARCollections[destinationAirport.Identifier];
            }

            return starCollection;
        }

        /// <summary>
        /// Same guard-and-push flow as SetStarCollection, using the destination airport's approach
        /// collection.
        /// </summary>
        public void SetApproachCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            if (
                _navigationManager == null ||
                _navigationManager.NavigationHandler == null)
            {
                return;
            }

            var approachCollection = GetApproachCollection(destinationAirport);

            if (approachCollection == null || approachCollection.ApproachCollection == null)
            {
                return;
            }

            _navigationManager.NavigationHandler.SetApproachCollection(departureAirport?.Identifier, destinationAirport?.Identifier, approachCollection.ApproachCollection);
        }

        /// <summary>
        /// Built and cached like the STAR collection, keyed by path first point, but the repository
        /// lookup takes no no-use map, so no approaches are excluded.
        /// </summary>
        public EApproachCollection GetApproachCollection(IAirport destinationAirport)
        {
            EApproachCollection approachCollection = null;

            if (destinationAirport == null)
            {
                return approachCollection;
            }

            if (!m_ApproachCollections.ContainsKey(destinationAirport.Identifier))
            {
                Dictionary<string, ISidStarWrapper> distinctApproaches = new Dictionary<string, ISidStarWrapper>();

                var approaches = this._navigationManager.Repository.GetApproachListForAirport(destinationAirport.Identifier);
                approaches.Select(s =>
                {
                    s.GetAllSidStarWrappers().Select(w =>
                    {
                        var comparer = w.Identifier + "-" + w.RunwayIdentifier;

                        if (w.Path != null && w.Path.Points.Any())
                        {
                            comparer += w.Path.FirstPoint().Identifier + w.Path.Count().ToString();
                        }

                        if (!distinctApproaches.ContainsKey(comparer))
                        {
                            distinctApproaches.Add(comparer, w);
                        }

                        return w;

                    }).ToList();

                    return s;

                }).ToList();

                var result = new EApproachCollection
                {
                    AirportICAO = destinationAirport.Identifier,
                    ApproachCollection = distinctApproaches.Values.ToList()
                };

                ApplyAdditionalDistances(result, _user);

                m_ApproachCollections.Add(destinationAirport.Identifier, result);
            }

            if (m_ApproachCollections.ContainsKey(destinationAirport.Identifier))
            {
                approachCollection = m_ApproachCollections[destinationAirport.Identifier];
            }

            return approachCollection;
        }

        /// <summary>
        /// Sets AdditionalDistance in place on each SID wrapper whose procedure identifier, runway
        /// identifier and enroute point all match a configured entry; the first matching entry wins
        /// and unmatched wrappers keep their current value. Returns early when there are no
        /// wrappers, no user or no configured distances.
        /// </summary>
        private void ApplyAdditionalDistances(ESIDCollection sidCollection, IUser user)
        {
            if (
                sidCollection == null ||
                sidCollection.SIDCollection == null ||
                !sidCollection.SIDCollection.Any() ||
                user == null)
            {
                return;
            }

            var additionalDistances = GetAdditionalProcedureDistances(user, sidCollection.AirportICAO);

            if (additionalDistances == null || !additionalDistances.Any())
            {
                return;
            }

            foreach (var sidWrapper in sidCollection.SIDCollection)
            {
                if (sidWrapper == null)
                {
                    continue;
                }

                // An entry with a null Runway never matches, so it cannot apply to any wrapper.
                var additionalDistance = additionalDistances.FirstOrDefault(a =>
                {
                    return
                    a.ProcedureIdentifier == sidWrapper.Identifier &&
                    a.Runway != null && a.Runway.Identifier == sidWrapper.RunwayIdentifier &&
                    a.PointIdentifier == sidWrapper.EnroutePointIdentifier;
                });

                if (additionalDistance != null)
                {
                    sidWrapper.AdditionalDistance = additionalDistance.Distance;
                }
            }
        }

        /// <summary>
        /// STAR version of the distance step: the configured point may match either the wrapper's
        /// enroute point or the last point of its path.
        /// </summary>
        private void ApplyAdditionalDistances(ESTARCollection starCollection, IUser user)
        {
            if (
                starCollection == null ||
                starCollection.STARCollection == null ||
                !starCollection.STARCollection.Any() ||
                user == null)
            {
                return;
            }

            var additionalDistances = GetAdditionalProcedureDistances(user, starCollection.AirportICAO);

            if (additionalDistances == null || !additionalDistances.Any())
            {
                return;
            }

            foreach (var starWrapper in starCollection.STARCollection)
            {
                if (starWrapper == null)
                {
                    continue;
                }

                // Example: for a STAR with no matching enroute point whose path ends at "FAF1", an
                // entry with the same procedure and runway and point "FAF1" still applies.
                var additionalDistance = additionalDistances.FirstOrDefault(a =>
                {
                    return
                    a.ProcedureIdentifier == starWrapper.Identifier &&
                    a.Runway != null && a.Runway.Identifier == starWrapper.RunwayIdentifier &&
                    (a.PointIdentifier == starWrapper.EnroutePointIdentifier || (starWrapper.Path != null && a.PointIdentifier == starWrapper.Path.LastPoint().Identifier));
                });

                if (additionalDistance != null)
                {
                    starWrapper.AdditionalDistance = additionalDistance.Distance;
                }
            }
        }

        /// <summary>
        /// Approach version; matching is the same as for SIDs, using only the enroute point.
        /// </summary>
        private void ApplyAdditionalDistances(EApproachCollection approachCollection, IUser user)
        {
            if (
                approachCollection == null ||
                approachCollection.ApproachCollection == null ||
                !approachCollection.ApproachCollection.Any() ||
                user == null)
            {
                return;
            }

            var additionalDistances = GetAdditionalProcedureDistances(user, approachCollection.AirportICAO);

            if (additionalDistances == null || !additionalDistances.Any())
            {
                return;
            }

            foreach (var starWrapper in approachCollection.ApproachCollection)
            {
                if (starWrapper == null)
                {
                    continue;
                }

                var additionalDistance = additionalDistances.FirstOrDefault(a =>
                {
                    return
                    a.ProcedureIdentifier == starWrapper.Identifier &&
                    a.Runway != null && a.Runway.Identifier == starWrapper.RunwayIdentifier &&
                    a.PointIdentifier == starWrapper.EnroutePointIdentifier;
                });

                if (additionalDistance != null)
                {
                    starWrapper.AdditionalDistance = additionalDistance.Distance;
                }
            }
        }

        /// <summary>
        /// Returns an empty list, never null, when the user or identifier is missing or the airport
        /// is not in the repository, so callers can test Any directly.
        /// </summary>
        private IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IUser user, string airportIcaoIdentifier)
        {
            if (
                user == null ||
                string.IsNullOrEmpty(airportIcaoIdentifier))
            {
                return new List<IAdditionalProcedureDistance>();
            }

            // The distance manager comes from the user's own configuration instance, so different
            // users can get different distances for the same airport.
            var additionalProcedureDistanceManager = ASConfiguration.EApplication.UserInstance(user).AdditionalProcedureDistancesManager;

            // The manager needs the airport entity rather than its identifier, so it is looked up
            // in the repository by exact identifier match.
            var airport = this._navigationManager.Repository.Airports.FirstOrDefault(a => a.Identifier == airportIcaoIdentifier);
            if (airport == null)
            {
                return new List<IAdditionalProcedureDistance>();
            }

            return additionalProcedureDistanceManager.GetAdditionalProcedureDistancesForAirport(airport);
        }

        /// <summary>
        /// Returns the stored inner map itself, so edits by a caller change the stored data; for a
        /// missing, null or unknown key a new empty map is returned.
        /// </summary>
        public Dictionary<string, List<string>> GetNoUseSidsForAirport(string airportIcaoCode)
        {
            if (
                string.IsNullOrEmpty(airportIcaoCode) ||
                m_NoUseSids == null ||
                !m_NoUseSids.Any() ||
                !m_NoUseSids.ContainsKey(airportIcaoCode))
            {
                return new Dictionary<string, List<string>>();
            }
            return m_NoUseSids[airportIcaoCode];
        }

        /// <summary>
        /// Same lookup as GetNoUseSidsForAirport against the stored no-use STAR map.
        /// </summary>
        public Dictionary<string, List<string>> GetNoUseStarsForAirport(string airportIcaoCode)
        {
            if (
                string.IsNullOrEmpty(airportIcaoCode) ||
                m_NoUseStars == null ||
                !m_NoUseStars.Any() ||
                !m_NoUseStars.ContainsKey(airportIcaoCode))
            {
                return new Dictionary<string, List<string>>();
            }
            return m_NoUseStars[airportIcaoCode];
        }

        #endregion Other methods
    }
}
