/*
 * Builds and edits flight routes between one departure and one destination airport. Navigation
 * lookups go to an injected navigation-data object, and route construction goes to an injected
 * factory that receives this controller on every call. The constructor prepares the SID, STAR and
 * approach collections for the airport pair. InitializeATCRouteItems does the core work: it parses
 * an ATC route string into items, drops procedures the new text no longer names, filters no-use
 * procedures and resolves SID, STAR and approach, retrying with looser runway constraints. The
 * update methods call it after route or runway changes, and GetATCRouteFromATCRouteItems turns the
 * items back into text with or without procedure names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteFactory;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteNavigationData;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRoute.FlightRouteController
{
    /// <summary>
    /// Holds the airport pair for its whole lifetime. Each Create method hands that pair, or an
    /// existing route, to the factory together with this instance.
    /// </summary>
    public class FlightRouteController : IFlightRouteController
    {
        /// <summary>
        /// Supplies procedure collections, no-use lists, validity checks and route resolution. Only
        /// the constructor path checks it for null; every other member calls it directly.
        /// </summary>
        private readonly IFlightRouteNavigationData _navigationManager;
        /// <summary>
        /// Builds every route type. Each call passes this controller as the first argument.
        /// </summary>
        private readonly IFlightRouteFactory _factory;
        /// <summary>
        /// The airport pair is fixed at construction. The creation overloads that take flight rules
        /// use these fields rather than a pair given per call.
        /// </summary>
        private readonly IAirport _departureAirport;
        private readonly IAirport _destinationAirport;

        public FlightRouteController(IFlightRouteNavigationData navigationManager,IFlightRouteFactory factory,IAirport departureAirport,
                                IAirport destinationAirport)
        {
            _navigationManager = navigationManager;
            _factory = factory;
            _departureAirport = departureAirport;
            _destinationAirport = destinationAirport;

            // Procedure collections are set up once for this airport pair, before any route is
            // created or edited.
            InitializeAirportProcedures(departureAirport, destinationAirport);
        }

        private void InitializeAirportProcedures(IAirport departureAirport, IAirport destinationAirport)
        {
            // A null navigation manager skips the loading without throwing, so construction still
            // succeeds.
            if (_navigationManager == null)
            {
                return;
            }

            _navigationManager.SetSidCollection(departureAirport, destinationAirport);
            _navigationManager.SetStarCollection(departureAirport, destinationAirport);
            _navigationManager.SetApproachCollection(departureAirport, destinationAirport);
        }

        /// <summary>
        /// These getters forward to the navigation data. The airport argument is not checked
        /// against the pair given at construction.
        /// </summary>
        public ESIDCollection GetSidCollection(IAirport departureAirport)
        {
            return _navigationManager.GetSIDCollection(departureAirport);
        }

        public ESTARCollection GetStarCollection(IAirport destinationAirport)
        {
            return _navigationManager.GetSTARCollection(destinationAirport);
        }

        public EApproachCollection GetApproachCollection(IAirport destinationAirport)
        {
            return _navigationManager.GetApproachCollection(destinationAirport);
        }

        /// <summary>
        /// The inner map has the shape that InitializeATCRouteItems reads back per airport
        /// identifier: runway identifier mapped to the names of procedures to avoid.
        /// </summary>
        public void SetNoUseSids(Dictionary<string, Dictionary<string, List<string>>> sidsToAvoid)
        {
            _navigationManager.SetNoUseSids(sidsToAvoid);
        }

        public void SetNoUseStars(Dictionary<string, Dictionary<string, List<string>>> starsToAvoid)
        {
            _navigationManager.SetNoUseStars(starsToAvoid);
        }

        /// <summary>
        /// Only forwards the new time. Routes that already exist are not recomputed here.
        /// </summary>
        public void SetDepartureTime(DateTime departureTime)
        {
            _navigationManager.ChangeDepartureTime(departureTime);
        }

        /// <summary>
        /// The CreateFlightRoute overloads differ only in what they pass on: flight rules alone,
        /// then an ATC route string, then a persist flag, or a SID/STAR calculation specification.
        /// The airports always come from the fields.
        /// </summary>
        public EFlightRoute CreateFlightRoute(IEFlightRules flightRules)
        {
            return _factory.CreateFlightRoute(this, flightRules, _departureAirport, _destinationAirport);
        }

        public EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute)
        {
            return _factory.CreateFlightRoute(this, flightRules, _departureAirport, _destinationAirport, atcRoute);
        }

        public EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute, bool shouldPersistSIDSTAR)
        {
            return _factory.CreateFlightRoute(this, flightRules, _departureAirport, _destinationAirport, atcRoute, shouldPersistSIDSTAR);
        }

        public EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            return _factory.CreateFlightRoute(this, flightRules, _departureAirport, _destinationAirport, atcRoute, sidStarCalculationSpecification);
        }

        /// <summary>
        /// These overloads derive a custom route from an existing route, optionally with a new ATC
        /// string and a calculation specification. The flight-rules overload further down uses the
        /// stored airport pair instead, plus a flag about airports in the ATC text.
        /// </summary>
        public ECustomFlightRoute CreateCustomFlightRoute(EFlightRoute originalRoute, bool shouldPersistSIDSTAR)
        {
            return _factory.CreateCustomFlightRoute(this, originalRoute, shouldPersistSIDSTAR);
        }

        public ECustomFlightRoute CreateCustomFlightRoute(EFlightRoute originalRoute, string atcRoute, bool shouldPersistSidStar)
        {
            return _factory.CreateCustomFlightRoute(this, originalRoute, atcRoute, shouldPersistSidStar);
        }

        public ECustomFlightRoute CreateCustomFlightRoute(
            EFlightRoute originalRoute, 
            string atcRoute, 
            bool shouldPersistSIDSTAR,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            return _factory.CreateCustomFlightRoute(this, originalRoute, atcRoute, shouldPersistSIDSTAR, sidStarCalculationSpecification);
        }

        public ECustomFlightRoute CreateCustomFlightRoute(IEFlightRules flightRules, string atcRoute, bool removeAirportsFromAtc)
        {
            return _factory.CreateCustomFlightRoute(this, flightRules, _departureAirport, _destinationAirport, atcRoute, removeAirportsFromAtc);
        }

        /// <summary>
        /// Company routes are built from flight rules alone, from flight rules with an ATC string
        /// and specification, or by copying an existing route with an id, name, key and remarks.
        /// </summary>
        public ECompanyFlightRoute CreateCompanyFlightRoute(IEFlightRules flightRules)
        {
            return _factory.CreateCompanyFlightRoute(this, flightRules);
        }

        public ECompanyFlightRoute CreateCompanyFlightRoute(
            IEFlightRules flightRules, 
            string atcRoute,
            bool shouldPersistSIDSTAR,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            return _factory.CreateCompanyFlightRoute(this, flightRules, _departureAirport, _destinationAirport,
                                                atcRoute, shouldPersistSIDSTAR, sidStarCalculationSpecification);
        }

        public ECompanyFlightRoute CreateCompanyFlightRoute(EFlightRoute originalRoute, string routeId, string routeName, string routeKey, string routeRemarks, bool shouldPersistSIDSTAR)
        {
            return _factory.CreateCompanyFlightRoute(this, originalRoute, routeId, routeName, routeKey, routeRemarks, shouldPersistSIDSTAR);
        }

        /// <summary>
        /// PDP routes take a point identifier and are built either from flight rules and ATC text
        /// with the stored airports, or from an existing route.
        /// </summary>
        public EPDPRoute CreatePDPRoute(IEFlightRules flightRules, string atcRoute, string pdpPointIdentifier)
        {
            return _factory.CreatePDPRoute(this, this._departureAirport, this._destinationAirport, flightRules, atcRoute, pdpPointIdentifier);
        }

        public EPDPRoute CreatePDPRoute(EFlightRoute originalRoute, string pdpPointIdentifier)
        {
            return _factory.CreatePDPRoute(this, originalRoute, pdpPointIdentifier);
        } 

        /// <summary>
        /// RCF routes are built from flight rules, ATC text and a point identifier, with the stored
        /// airport pair.
        /// </summary>
        public ERCFRoute CreateRCFRoute(IEFlightRules flightRules, string atcRoute, string rcfPointIdentifier)
        {
            return _factory.CreateRCFRoute(this, _departureAirport, _destinationAirport, flightRules, atcRoute, rcfPointIdentifier);
        }

        /// <summary>
        /// Rebuilds the route's ATC items from atcRoute and resolves SID, STAR and approach,
        /// changing flightRoute in place. A null flightRoute does nothing, and a null specification
        /// throws. When keepAnyExistingSidstar is set, the method stops right after parsing. The
        /// specification is also changed along the way: runway identifiers may be cleared and the
        /// enroute-transition flag set, and a caller that reuses the object sees those changes.
        /// Exceptions during resolution are logged as warnings and swallowed, so everything set
        /// before the failure stays on the route.
        /// </summary>
        public void InitializeATCRouteItems(EFlightRoute flightRoute, string atcRoute, bool keepAnyExistingSidstar,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            if (flightRoute == null)
            {
                return;
            }

            if (sidStarCalculationSpecification == null)
            {
                throw new Exception("SIDSTARCalculationSpecification is missing");
            }

            // Items are parsed before the keep-existing check, so even a kept SID/STAR gets items
            // freshly built from atcRoute.
            flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(atcRoute);
            
            if (keepAnyExistingSidstar)
            {
                return;
            }

            // The SID is dropped only when all four conditions hold: one is set, the route's
            // ATCRoute contains its identifier, the passed atcRoute does not, and atcRoute opens
            // with a direct leg. A new text that names the SID keeps it.
            bool atcRouteStartsWithDirectLeg = FlightRouteHelperLocator.Helper.DoesAtcRouteStartWithDirectLeg(atcRoute);
            if (flightRoute.SID != null
                && flightRoute.ATCRoute.Contains(flightRoute.SID.Identifier)
                && !atcRoute.Contains(flightRoute.SID.Identifier)
                && atcRouteStartsWithDirectLeg)
            {
                flightRoute.RemoveSid();
            }

            // The same four-part test is applied to the STAR at the end of the text. Removing the
            // STAR also clears the approach.
            bool atcRouteEndsWithDirectLeg = FlightRouteHelperLocator.Helper.DoesAtcRouteEndWithDirectLeg(atcRoute);
            if (flightRoute.STAR != null
                && flightRoute.ATCRoute.Contains(flightRoute.STAR.Identifier)
                && !atcRoute.Contains(flightRoute.STAR.Identifier)
                && atcRouteEndsWithDirectLeg)
            {
                flightRoute.RemoveStar();
                flightRoute.Approach = null;
            }

            try
            {
                // Builds a flat list of SID names to avoid. With no departure runway in the
                // specification, every runway's list is merged; otherwise only the list keyed by
                // that runway is used. Example: map {A: [X], B: [Y]} with runway B gives [Y], and
                // an empty runway gives [X, Y].
                Dictionary<string, List<string>> noUseSids = _navigationManager.GetNoUseSidsForAirport(flightRoute.DepartureAirport.Airport.Identifier);
                List<string> noUseSidsForDifferentAtcDepartureRunway = new List<string>();
                foreach (KeyValuePair<string, List<string>> noUseSidForDifferentAtcDepartureRunway in noUseSids)
                {
                    if (string.IsNullOrEmpty(sidStarCalculationSpecification.DepartureRunwayIdentifier)
                        || noUseSidForDifferentAtcDepartureRunway.Key == sidStarCalculationSpecification.DepartureRunwayIdentifier)
                    {
                        noUseSidsForDifferentAtcDepartureRunway.AddRange(noUseSidForDifferentAtcDepartureRunway.Value);
                    }
                }

                // The same runway filter is applied to the destination airport's STAR lists, using
                // the destination runway.
                Dictionary<string, List<string>> noUseStars = _navigationManager.GetNoUseStarsForAirport(flightRoute.DestinationAirport.Airport.Identifier);
                List<string> noUseStarsForDifferentAtcDestinationRunway = new List<string>();
                foreach (KeyValuePair<string, List<string>> noUseStarForDifferentAtcDestinationRunway in noUseStars)
                {
                    if (string.IsNullOrEmpty(sidStarCalculationSpecification.DestinationRunwayIdentifier)
                        || noUseStarForDifferentAtcDestinationRunway.Key == sidStarCalculationSpecification.DestinationRunwayIdentifier)
                    {
                        noUseStarsForDifferentAtcDestinationRunway.AddRange(noUseStarForDifferentAtcDestinationRunway.Value);
                    }
                }

                // A no-use SID counts only at the very start of atcRoute, matched by string
                // prefix. Its item is then looked up by exact name, so a prefix that matches only
                // part of a longer first word finds no item and removes nothing.
                string noUseSid = noUseSidsForDifferentAtcDepartureRunway.FirstOrDefault(sid => atcRoute.StartsWith(sid));
                if (!string.IsNullOrEmpty(noUseSid))
                {
                    EATCRouteItem item = (flightRoute.ATCRouteItems != null) ? flightRoute.ATCRouteItems.FirstOrDefault(item1 => item1.ItemName == noUseSid) : null;
                    if (item != null)
                    {
                        flightRoute.ATCRouteItems.Remove(item);
                    }
                }

                // A no-use STAR counts only at the end of atcRoute, matched by suffix, and its
                // item is likewise removed by exact name.
                string noUseStar = noUseStarsForDifferentAtcDestinationRunway.FirstOrDefault(star => atcRoute.EndsWith(star));
                if (!string.IsNullOrEmpty(noUseStar))
                {
                    EATCRouteItem item = (flightRoute.ATCRouteItems != null) ? flightRoute.ATCRouteItems.FirstOrDefault(item1 => item1.ItemName == noUseStar) : null;
                    if (item != null)
                    {
                        flightRoute.ATCRouteItems.Remove(item);
                    }
                }

                // Resolution gets the route's ATCRoute and the full no-use maps for all runways,
                // not the filtered lists built above.
                global::SelnoTix.NavigationDatabase.Route.Route route = 
                    _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);

                // A null result ends processing with a warning. The items parsed above stay on the
                // flight route.
                if (route == null)
                {
                    ASLogManager.Instance.GetLogger(typeof(FlightRouteController)).WarningFormat("Dep: {0} - Dest: {1} - Failed to load SID/STARs from NAV database - route is null",flightRoute.DepartureAirport.Airport.Identifier,flightRoute.DestinationAirport.Airport.Identifier);
                    return;
                }

                // When no SID resolves, a SID-looking first item is removed and resolution runs
                // again. If the items still hold a SID and none resolves, the departure runway is
                // cleared on the specification for a third try.
                if (route.Sid == null)
                {
                    if (_navigationManager.DoesATCRouteItemsContainSID(flightRoute))
                    {
                        RemoveSIDFromATCRouteItems(flightRoute);
                    }

                    route = _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);
                    
                    if ( _navigationManager.DoesATCRouteItemsContainSID(flightRoute) && route.Sid == null)
                    {
                        sidStarCalculationSpecification.DepartureRunwayIdentifier = string.Empty;
                        route = _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);
                    }
                }

                // A resolved SID is stored whether or not it is a MissedApproachWrapper. The cast
                // passes it through with its concrete type, and both branches keep the route's
                // existing SidSource.
                if (route.Sid != null)
                {
                    if (route.Sid is MissedApproachWrapper)
                    {
                        MissedApproachWrapper missedApproachWrapper = (MissedApproachWrapper) route.Sid;
                        flightRoute.SetSID(missedApproachWrapper, flightRoute.SidSource);
                    }
                    else
                    {
                        flightRoute.SetSID(route.Sid, flightRoute.SidSource);
                    }
                }

                // With no STAR and no approach, the STAR gets the same retry as the SID: remove a
                // trailing STAR item, resolve again, then clear the destination runway. With an
                // approach but no STAR, the approach is taken only when no destination runway is
                // given or its runway matches.
                if (route.Star == null)
                {
                    if (route.Approach == null)
                    {
                        if (_navigationManager.DoesATCRouteItemsContainSTAR(flightRoute))
                        {
                            RemoveSTARFromATCRouteItems(flightRoute);
                        }

                        route = _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);
                        
                        if (_navigationManager.DoesATCRouteItemsContainSTAR(flightRoute) && route.Star == null)
                        {
                            sidStarCalculationSpecification.DestinationRunwayIdentifier = string.Empty;
                            route = _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);
                        }
                    }
                    else if (!string.IsNullOrEmpty(sidStarCalculationSpecification.DestinationRunwayIdentifier))
                    {
                        if (route.Approach.RunwayIdentifier == sidStarCalculationSpecification.DestinationRunwayIdentifier)
                        {
                            flightRoute.Approach = route.Approach;
                        }
                    }
                    else
                    {
                        flightRoute.Approach = route.Approach;
                    }
                }

                // When enroute-transition approaches may replace STARs and the route's last part
                // is the approach's enroute point, only the approach is taken (runway-checked) and
                // no STAR is set. Otherwise the STAR is set when the runway matches or none is
                // given, and the approach fills in only if the flight route has none yet.
                if (route.Star != null)
                {
                    if (_navigationManager.AllowUsingEnrouteTransitionApproachesInsteadOfSTARs
                        && route.Approach != null && route.LastPart == route.Approach.EnroutePointIdentifier)
                    {
                        
                        if (!string.IsNullOrEmpty(sidStarCalculationSpecification.DestinationRunwayIdentifier))
                        {
                            if (route.Approach.RunwayIdentifier == sidStarCalculationSpecification.DestinationRunwayIdentifier)
                            {
                                flightRoute.Approach = route.Approach;
                            }
                        }
                        else
                        {
                            flightRoute.Approach = route.Approach;
                        }
                    }
                    else
                    {

                        if (!string.IsNullOrEmpty(sidStarCalculationSpecification.DestinationRunwayIdentifier))
                        {
                            if (route.Star.RunwayIdentifier == sidStarCalculationSpecification.DestinationRunwayIdentifier)
                            {
                                flightRoute.SetSTAR(route.Star, flightRoute.StarSource);
                            }
                        }
                        else
                        {
                            flightRoute.SetSTAR(route.Star, flightRoute.StarSource);
                        }

                        if (flightRoute.Approach == null && route.Approach != null)
                        {
                            flightRoute.Approach = route.Approach;
                        }
                    }
                }

                // This is a last attempt to find an approach when neither STAR nor approach
                // resolved and the route text does not end with a direct leg. The flag to add
                // approach enroute transitions to the STAR list is set and left set on the
                // specification. Only the approach from this extra result is copied onto route, so
                // route.Star stays null.
                if (route.Star == null
                    && route.Approach == null
                    && !route.AtcRoute.EndsWith(EFlightRoute.DCTString))
                {
                    sidStarCalculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = true;
                    global::SelnoTix.NavigationDatabase.Route.Route returnedRoute2 =
                        _navigationManager.CreateRoute(flightRoute.ATCRoute, flightRoute.DepartureAirport.Airport,
                                                   flightRoute.DestinationAirport.Airport, noUseSids, noUseStars,
                                                   sidStarCalculationSpecification);

                    if (returnedRoute2.Approach != null)
                    {
                        route.Approach = returnedRoute2.Approach;
                    }
                }

                // If no approach has been found after all attempts, the method warns and stops.
                // Any SID or STAR already set stays on the route.
                if (route.Approach == null)
                {
                    ASLogManager.Instance.GetLogger(typeof(FlightRouteController)).WarningFormat("Dep: {0} - Dest: {1} - None Approach found in NAV database", flightRoute.DepartureAirport.Airport.Identifier, flightRoute.DestinationAirport.Airport.Identifier);
                    return;
                }

                // The approach is taken outright when the navigation data says to always connect
                // or when there is no STAR. Otherwise it is taken only if the STAR path's last
                // point has the same identifier as the approach path's first point. Example: a
                // STAR ending at P and an approach starting at P connect; an approach starting at
                // Q leaves any approach set earlier in place.
                if (_navigationManager.ShouldAlwaysConnectApproachesToStars || route.Star == null)
                {
                    flightRoute.Approach = route.Approach;
                }
                else if (route.Star != null
                    && route.Star.Path != null
                    && route.Star.Path.Any()
                    && route.Approach != null
                    && route.Approach.Path != null
                    && route.Approach.Path.Any()
                    && route.Star.Path.LastPoint().Identifier == route.Approach.Path.FirstPoint().Identifier)
                {
                    flightRoute.Approach = route.Approach;
                }
            }
            catch (Exception exception)
            {
                // Callers get no signal here, so a partly updated route looks the same as a fully
                // resolved one.
                ASLogManager.Instance.GetLogger(typeof(FlightRouteController)).Warning("Failed to load SID/STARs from new NAV database", exception);
            }
        }

        /// <summary>
        /// Applies a new ATC string. It records the string as OriginalAtcRoute and drops a SID or
        /// STAR whose identifier appears in the route's ATCRoute but not in the new string (ordinal
        /// match). It then re-runs InitializeATCRouteItems and sets stay items. A null
        /// specification is replaced by the default one. A null flightRoute skips the first part
        /// but is still passed to both later calls.
        /// </summary>
        public void UpdateATCRouteItems(EFlightRoute flightRoute, string atcString,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification, bool keepAnyExistingSidstar)
        {
            if (flightRoute != null)
            {
                flightRoute.OriginalAtcRoute = atcString;

                string currentAtcRoute = flightRoute.ATCRoute;
                // Unlike InitializeATCRouteItems, this removal needs no direct leg at the start of
                // the new text.
                if (flightRoute.SID != null
                    && currentAtcRoute.IndexOf(flightRoute.SID.Identifier, StringComparison.Ordinal) >= 0
                    && atcString.IndexOf(flightRoute.SID.Identifier, StringComparison.Ordinal) < 0)
                {
                    flightRoute.RemoveSid();
                }

                if (flightRoute.STAR != null
                    && currentAtcRoute.IndexOf(flightRoute.STAR.Identifier, StringComparison.Ordinal) >= 0
                    && atcString.IndexOf(flightRoute.STAR.Identifier, StringComparison.Ordinal) < 0)
                {
                    // Removing the STAR here leaves the approach on the route, whereas the removal
                    // inside InitializeATCRouteItems clears it.
                    flightRoute.RemoveStar();
                }
            }

            bool keepAnySidStar = keepAnyExistingSidstar;
            if (sidStarCalculationSpecification == null)
            {
                sidStarCalculationSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            }

            InitializeATCRouteItems(flightRoute, atcString, keepAnySidStar, sidStarCalculationSpecification);
            FlightRouteHelperLocator.Helper.SetStayItems(flightRoute, atcString);
        }

        /// <summary>
        /// Rechecks SID and STAR after new runways are chosen. A procedure is invalid if the
        /// airport's list no longer contains its identifier or it is not valid for the runway. An
        /// invalid one is removed and, where possible, replaced by a procedure that serves the
        /// runway and lists the route's first or last point among its enroute points. Resolution
        /// then runs again with only that runway set, and the other procedure is restored
        /// afterwards. A null runway skips its side.
        /// </summary>
        public void UpdateATCRouteItems(EFlightRoute flightRoute, ERunway departureRunway, ERunway destinationRunway)
        {
            if (flightRoute == null)
            {
                return;
            }

            // Existing items are kept; only a null or empty list is rebuilt from ATCRoute.
            if (flightRoute.ATCRouteItems == null || !flightRoute.ATCRouteItems.Any())
            {
                flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(flightRoute.ATCRoute);
            }

            if (flightRoute.SID != null && departureRunway != null)
            {
                bool sidInvalid = false;
                // Missed approaches are included in this lookup, so a SID that is a missed
                // approach can still be found by identifier.
                List<ESIDSTAR> allSids = _navigationManager.GetSIDsAndMissedApproachesForAirport(flightRoute.DepartureAirport.Airport.Identifier);
                ESIDSTAR selectedSid = allSids.FirstOrDefault(s => s.Identifier == flightRoute.SID.Identifier);
                ESIDSTAR newSidForSelectedDepartureRunway = null;

                if (selectedSid == null)
                {
                    sidInvalid = true;
                }
                else
                {
                    if (!_navigationManager.IsSIDSTARValidForRunway(selectedSid, departureRunway))
                    {
                        sidInvalid = true;

                        bool flightRouteContainsSID = _navigationManager.DoesATCRouteItemsContainSID(flightRoute);
                        bool flightRouteContainsSTAR = _navigationManager.DoesATCRouteItemsContainSTAR(flightRoute);
                        // A candidate must connect to the new runway and list the route's first
                        // point among its enroute points. That point comes from the helper, given
                        // whether the items currently hold a SID or STAR.
                        IEnumerable<ESIDSTAR> sidsCoveringDepartureRunway =
                        allSids.Where(
                            s =>
                            s.RunwayConnections.Any(r => r.Identifier == departureRunway.Identifier)
                            && s.EnroutePoints.Any(e => e.Identifier == FlightRouteHelperLocator.Helper.GetFirstPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR)));
                        
                        if (sidsCoveringDepartureRunway.Any())
                        {
                            // The first candidate's matching enroute point becomes the target
                            // point for the distance ranking below.
                            var enroutePoint = sidsCoveringDepartureRunway.FirstOrDefault(s => s.EnroutePoints.Any(e => e.Identifier == FlightRouteHelperLocator.Helper.GetFirstPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR))).EnroutePoints.FirstOrDefault(e => e.Identifier == FlightRouteHelperLocator.Helper.GetFirstPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR)).Point;
                            // Sorting by ascending distance picks the SID with the shortest path
                            // from the new runway to that point.
                            newSidForSelectedDepartureRunway = sidsCoveringDepartureRunway.OrderBy(s => s.Distance(departureRunway, enroutePoint, false)).FirstOrDefault();
                        }
                    }
                }

                // The presence flags are read again after RemoveSid. The replacement is set only
                // if one of its enroute points still matches the first point computed then;
                // otherwise the route is left without a SID at this step.
                if (sidInvalid)
                {
                    flightRoute.RemoveSid();
                    if (newSidForSelectedDepartureRunway != null)
                    {
                        bool flightRouteContainsSID = _navigationManager.DoesATCRouteItemsContainSID(flightRoute);
                        bool flightRouteContainsSTAR = _navigationManager.DoesATCRouteItemsContainSTAR(flightRoute);

                        ESIDSTARPoint point = newSidForSelectedDepartureRunway.EnroutePoints.FirstOrDefault(
                            e => e.Identifier == FlightRouteHelperLocator.Helper.GetFirstPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR));

                        if (point != null)
                        {
                            flightRoute.SetSID(new SidStarWrapper(newSidForSelectedDepartureRunway,
                                                              departureRunway, point.Point),
                                           flightRoute.SidSource);
                        }
                    }

                    // The STAR and its source are saved because re-initialization can replace
                    // them. Afterwards the saved STAR is applied again as an auto-selected arrival
                    // procedure, the items are reparsed, and the saved source is put back.
                    ISidStarWrapper oldStar = flightRoute.STAR;
                    SidStarSource oldStarSource = flightRoute.StarSource;

                    // A fresh default specification is limited to the new departure runway.
                    // Re-initialization runs on ATCRouteWithoutSIDSTAR with keep-existing turned
                    // off.
                    IESIDSTARCalculationSpecification sidStarCalculationSpecification =
                    SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                    sidStarCalculationSpecification.DepartureRunwayIdentifier =
                    departureRunway.Identifier;
                    bool keepAnyExistingSidStar = false;
                    InitializeATCRouteItems(flightRoute, flightRoute.ATCRouteWithoutSIDSTAR, keepAnyExistingSidStar,
                                        sidStarCalculationSpecification);
                    UpdateATCRouteItemsWithArrivalProcedure(flightRoute, oldStar, new SidStarSource(ProcedureSourceType.AutoSelected));
                    flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(flightRoute.ATCRoute);
                    flightRoute.SetSTARWithSource(flightRoute.STAR, oldStarSource);
                }
            }

            // The STAR side follows the same flow with four differences: a STAR is also invalid
            // when its own runway identifier differs from the chosen runway, the approach is
            // cleared along with it, the first candidate in list order is taken without distance
            // ranking, and the match uses the route's last point.
            if (flightRoute.STAR != null && destinationRunway != null)
            {
                bool starInvalid = false;
                List<ESIDSTAR> allStars = _navigationManager.GetSTARsForAirport(flightRoute.DestinationAirport.Airport.Identifier);
                ESIDSTAR selectedStar = allStars.FirstOrDefault(s => s.Identifier == flightRoute.STAR.Identifier);
                ESIDSTAR newStarForSelectedDestinationRunway = null;

                if (selectedStar == null)
                {
                    starInvalid = true;
                }
                else
                {
                    if (!_navigationManager.IsSIDSTARValidForRunway(selectedStar, destinationRunway)
                        || flightRoute.STAR.RunwayIdentifier != destinationRunway.Identifier)
                    {
                        starInvalid = true;

                        bool flightRouteContainsSID = _navigationManager.DoesATCRouteItemsContainSID(flightRoute);
                        bool flightRouteContainsSTAR = _navigationManager.DoesATCRouteItemsContainSTAR(flightRoute);
                        newStarForSelectedDestinationRunway =
                        allStars.FirstOrDefault(
                            s =>
                            s.RunwayConnections.Any(r => r.Identifier == destinationRunway.Identifier)
                            && s.EnroutePoints.Any(e => e.Identifier == FlightRouteHelperLocator.Helper.GetLastPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR)));
                    }
                }


                if (starInvalid)
                {
                    flightRoute.RemoveStar();
                    flightRoute.Approach = null;
                    if (newStarForSelectedDestinationRunway != null)
                    {
                        bool flightRouteContainsSID = _navigationManager.DoesATCRouteItemsContainSID(flightRoute);
                        bool flightRouteContainsSTAR = _navigationManager.DoesATCRouteItemsContainSTAR(flightRoute);

                        ESIDSTARPoint point = newStarForSelectedDestinationRunway.EnroutePoints.FirstOrDefault(
                            e => e.Identifier == FlightRouteHelperLocator.Helper.GetLastPointId(flightRoute, flightRouteContainsSID, flightRouteContainsSTAR));

                        if (point != null)
                        {
                            flightRoute.SetSTAR(new SidStarWrapper(newStarForSelectedDestinationRunway,
                                                               destinationRunway, point.Point),
                                            flightRoute.StarSource);
                        }
                    }

                    // Here it is the SID that is saved, then restored with its source after
                    // re-initialization.
                    ISidStarWrapper oldSid = flightRoute.SID;
                    SidStarSource oldSidSource = flightRoute.SidSource;

                    IESIDSTARCalculationSpecification sidStarCalculationSpecification =
                    SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                    sidStarCalculationSpecification.DestinationRunwayIdentifier =
                    destinationRunway.Identifier;
                    // Forcing of named SIDs and STARs is turned off only for this re-resolution.
                    // The departure-runway branch above leaves these defaults unchanged.
                    sidStarCalculationSpecification.ForceUseNamedSid = false;
                    sidStarCalculationSpecification.ForceUseNamedStar = false;
                    bool keepAnyExistingSidStar = false;
                    InitializeATCRouteItems(flightRoute, flightRoute.ATCRouteWithoutSIDSTAR, keepAnyExistingSidStar,
                                        sidStarCalculationSpecification);
                    flightRoute.SetSIDWithSource(oldSid, oldSidSource);
                    flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(flightRoute.ATCRoute);
                }
            }
        }

        /// <summary>
        /// Puts a chosen departure procedure on the route. Any procedure that is not a
        /// SidStarWrapper, including null, clears a SID item, makes the items begin with a direct
        /// leg, and sets the SID to null. A wrapper instead reparses the text without a leading
        /// direct leg and drops a SID-named first item.
        /// </summary>
        public void UpdateATCRouteItemsWithDepartureProcedure(EFlightRoute flightRoute, 
                                                              ISidStarWrapper departureProcedure,
                                                              SidStarSource source)
        {
            if (flightRoute == null)
            {
                return;
            }

            SidStarWrapper wrapper = departureProcedure as SidStarWrapper;
            if (wrapper == null)
            {
                RemoveSIDFromATCRouteItems(flightRoute);
                // The direct marker is inserted only when there are items and they do not already
                // begin with it, so repeated calls do not stack markers.
                if (flightRoute.ATCRouteItems != null
                    && flightRoute.ATCRouteItems.Any()
                    && flightRoute.ATCRouteItems.First().ItemName != FlightRouteControllerTextResources.DCTString)
                {
                    flightRoute.ATCRouteItems.Insert(0, new EATCRouteItem() { ItemName = FlightRouteControllerTextResources.DCTString });
                }
            }
            else
            {
                // The length check keeps the text as it is when it consists of the direct marker
                // alone, so stripping never leaves it empty.
                string atcRoute = flightRoute.ATCRoute.Trim();
                if (FlightRouteHelperLocator.Helper.DoesAtcRouteStartWithDirectLeg(atcRoute) && atcRoute.Length > FlightRouteControllerTextResources.DCTString.Length)
                {
                    atcRoute = FlightRouteHelperLocator.Helper.RemoveDCTFromStartOfAtcRoute(atcRoute);
                }
                flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(atcRoute);

                RemoveSIDFromATCRouteItems(flightRoute);
            }
            // The source is stored even when wrapper is null.
            flightRoute.SetSIDWithSource(wrapper, source);
        }

        /// <summary>
        /// Mirrors the departure method at the end of the route. The direct marker is appended only
        /// when the route has no approach. With a wrapper, a trailing marker is cut by its length
        /// and the rest trimmed before reparsing.
        /// </summary>
        public void UpdateATCRouteItemsWithArrivalProcedure(EFlightRoute flightRoute,
                                                            ISidStarWrapper arrivalProcedure,
                                                            SidStarSource source)
        {
            if (flightRoute == null)
            {
                return;
            }

            SidStarWrapper wrapper = arrivalProcedure as SidStarWrapper;
            if (wrapper == null)
            {
                RemoveSTARFromATCRouteItems(flightRoute);
                if (flightRoute.ATCRouteItems != null
                    && flightRoute.ATCRouteItems.Any()
                    && flightRoute.ATCRouteItems.Last().ItemName != FlightRouteControllerTextResources.DCTString
                    && flightRoute.Approach == null)
                {
                    flightRoute.ATCRouteItems.Add(new EATCRouteItem() { ItemName = FlightRouteControllerTextResources.DCTString });
                }
            }
            else
            {
                string atcRoute = flightRoute.ATCRoute.Trim();
                if (atcRoute.EndsWith(FlightRouteControllerTextResources.DCTString))
                {
                    atcRoute = atcRoute.Substring(0, atcRoute.Length - FlightRouteControllerTextResources.DCTString.Length).Trim();
                }

                flightRoute.ATCRouteItems = FlightRouteHelperLocator.Helper.GetRouteItemsFromATCString(atcRoute);

                RemoveSTARFromATCRouteItems(flightRoute);
            }
            flightRoute.SetSTARWithSource(wrapper, source);
        }

        /// <summary>
        /// Fills in a missing approach for a route that has a STAR. It resolves with empty no-use
        /// maps and uses the STAR's runway as the destination runway, and nothing changes if no
        /// approach comes back. flightRoute must not be null.
        /// </summary>
        public void UpdateRouteApproach(EFlightRoute flightRoute)
        {
            if (flightRoute.STAR != null && flightRoute.Approach == null)
            {
                Dictionary<string, List<string>> noUseSids = new Dictionary<string, List<string>>();
                Dictionary<string, List<string>> noUseStars = new Dictionary<string, List<string>>();

                var sidstarCalcSpec = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
                sidstarCalcSpec.DestinationRunwayIdentifier = flightRoute.STAR.RunwayIdentifier;
                global::SelnoTix.NavigationDatabase.Route.Route route = _navigationManager.CreateRoute(flightRoute.ATCRoute,
                                                              flightRoute.DepartureAirport.Airport,
                                                              flightRoute.DestinationAirport.Airport,
                                                              noUseSids,
                                                              noUseStars,
                                                              sidstarCalcSpec);
                
                if (route?.Approach != null)
                {
                    flightRoute.Approach = route.Approach;
                }
            }
        }

        /// <summary>
        /// Both checks work on raw ATC text and forward it to the navigation data with the given
        /// airports.
        /// </summary>
        public bool DoesATCRouteContainSID(string atcRoute, IAirport departureAirport, IAirport destinationAirport)
        {
            return _navigationManager.DoesATCRouteContainSID(atcRoute, departureAirport, destinationAirport);
        }

        public bool DoesATCRouteContainSTAR(string atcRoute, IAirport departureAirport, IAirport destinationAirport)
        {
            return _navigationManager.DoesATCRouteContainSTAR(atcRoute, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Rebuilds ATC text from the items and then adjusts both ends. When the items lack a SID
        /// but the route has one that is not a missed approach, the SID's enroute point is placed
        /// in front; the SID name is then added or removed according to shouldIncludeSid. The STAR
        /// end mirrors this with appends and trailing removal. Null items give an empty string.
        /// </summary>
        public string GetATCRouteFromATCRouteItems(EFlightRoute flightRoute, bool shouldIncludeSid, bool shouldIncludeStar)
        {
            if (flightRoute.ATCRouteItems == null)
            {
                return string.Empty;
            }

            StringBuilder atcRoute = new StringBuilder(flightRoute.ATCRouteItems.GetATCRouteFromATCRouteItems());
            
            bool flightRouteContainsSID = _navigationManager.DoesATCRouteItemsContainSID(flightRoute);
            if (!flightRouteContainsSID && flightRoute.SID != null && !(flightRoute.SID is MissedApproachWrapper))
            {
                string sidContainingAtcRoute = atcRoute.ToString();
                // When the text begins with the direct-leg marker, the first three characters are
                // cut and the rest trimmed, so the checks below look at the first real route item.
                if (sidContainingAtcRoute.StartsWith(FlightRouteControllerTextResources.DCTString))
                {
                    sidContainingAtcRoute = sidContainingAtcRoute.Substring(3).Trim();
                }

                // Example: items give "P1 P2", and the SID's enroute point is E with path points
                // {E, P3}. P1 is not on the path, so the result is "E P1 P2". If the first item
                // were P3, nothing would be inserted, and a SID ending in manual termination never
                // gets a point inserted.
                if (!sidContainingAtcRoute.StartsWith(flightRoute.SID.EnroutePointIdentifier))
                {
                    string firstAtcRouteItem = string.Empty;
                    if (!string.IsNullOrEmpty(sidContainingAtcRoute))
                    {
                        if (sidContainingAtcRoute.IndexOf(" ", StringComparison.Ordinal) >= 0)
                        {
                            firstAtcRouteItem = sidContainingAtcRoute.Substring(0, sidContainingAtcRoute.IndexOf(" ", StringComparison.Ordinal)).Trim();
                        }
                        else
                        {
                            firstAtcRouteItem = sidContainingAtcRoute;
                        }
                    }

                    bool atcRouteContainsSIDEnroutePoint = flightRoute.SID.Path.Points.Any(p => p.Identifier == firstAtcRouteItem);
                    if (!atcRouteContainsSIDEnroutePoint && !flightRoute.SID.IsLastPartManualTermination)
                    {
                        atcRoute.Insert(0, string.Format("{0} ", flightRoute.SID.EnroutePointIdentifier));
                    }
                }
            }

            if (shouldIncludeSid)
            {
                if (flightRoute.SID != null && !(flightRoute.SID is MissedApproachWrapper))
                {
                    string sidContainingAtcRoute = atcRoute.ToString();
                    // Checking the prefix against both the identifier and the ARINC 424 identifier
                    // avoids adding a name that is already there. Continuing the example, SID S
                    // turns "E P1 P2" into "S E P1 P2".
                    if (!sidContainingAtcRoute.StartsWith(flightRoute.SID.Identifier)
                        && !sidContainingAtcRoute.StartsWith(flightRoute.SID.Arinc424Identifier))
                    {
                        atcRoute.Insert(0, string.Format("{0} ", flightRoute.SID.Identifier));
                    }
                }
            }
            else
            {
                // A SID name is removed only when the items were recognised as holding a SID and
                // the text starts with that name. A SID whose identifier equals its enroute point
                // is kept, because removing it would also remove the point.
                if (flightRoute.SID != null && flightRouteContainsSID)
                {
                    string atcRouteContainingSid = atcRoute.ToString();
                    if (atcRouteContainingSid.StartsWith(flightRoute.SID.Identifier)
                        || atcRouteContainingSid.StartsWith(flightRoute.SID.Arinc424Identifier))
                    {
                        if (flightRoute.SID.Identifier != flightRoute.SID.EnroutePointIdentifier)
                        {
                            // StringBuilder.Replace removes every occurrence of the name followed
                            // by a space, not only the one at the start.
                            atcRoute.Replace(flightRoute.SID.Identifier + " ", "");

                            atcRoute.Replace(flightRoute.SID.Arinc424Identifier + " ", "");
                        }
                    }
                }
            }

            bool flightRouteContainsSTAR = _navigationManager.DoesATCRouteItemsContainSTAR(flightRoute);
            if (!flightRouteContainsSTAR && flightRoute.STAR != null)
            {
                string starContainingAtcRoute = atcRoute.ToString();
                if (starContainingAtcRoute.EndsWith(FlightRouteControllerTextResources.DCTString))
                {
                    // A trailing direct marker is cut the same way, as the last three characters,
                    // before the end-of-route checks.
                    starContainingAtcRoute = starContainingAtcRoute.Substring(0, starContainingAtcRoute.Length - 3).Trim();
                }

                if (!starContainingAtcRoute.EndsWith(flightRoute.STAR.EnroutePointIdentifier))
                {
                    string lastAtcRouteItem = string.Empty;
                    if (!string.IsNullOrEmpty(starContainingAtcRoute))
                    {
                        if (starContainingAtcRoute.IndexOf(" ", StringComparison.Ordinal) >= 0)
                        {
                            // The last item is taken from the last space onward, the mirror of the
                            // first-item extraction.
                            lastAtcRouteItem = starContainingAtcRoute.Substring(starContainingAtcRoute.LastIndexOf(" ", StringComparison.Ordinal)).Trim();
                        }
                        else
                        {
                            lastAtcRouteItem = starContainingAtcRoute;
                        }
                    }

                    bool atcRouteContainsSTAREnroutePoint = flightRoute.STAR.Path.Points.Any(p => p.Identifier == lastAtcRouteItem);
                    // Besides the path check, the enroute point is not appended when the text
                    // already contains the enroute point followed by the STAR name.
                    if (!atcRouteContainsSTAREnroutePoint
                        && !atcRoute.ToString().Contains(string.Format("{0} {1}",flightRoute.STAR.EnroutePointIdentifier, flightRoute.STAR.Identifier)))
                    {
                        atcRoute.AppendFormat(" {0}", flightRoute.STAR.EnroutePointIdentifier);
                    }
                }
            }

            if (shouldIncludeStar)
            {
                if (flightRoute.STAR != null)
                {
                    string starContainingAtcRoute = atcRoute.ToString();
                    // Checking the suffix against both identifiers avoids appending a STAR name
                    // that is already at the end.
                    if (!starContainingAtcRoute.EndsWith(flightRoute.STAR.Identifier)
                        && !starContainingAtcRoute.EndsWith(flightRoute.STAR.Arinc424Identifier))
                    {
                        atcRoute.AppendFormat(" {0}", flightRoute.STAR.Identifier);
                    }
                }
            }
            else
            {
                if (flightRoute.STAR != null && flightRouteContainsSTAR)
                {
                    string atcRouteContainingStar = atcRoute.ToString();
                    if (atcRouteContainingStar.EndsWith(flightRoute.STAR.Identifier)
                        || atcRouteContainingStar.EndsWith(flightRoute.STAR.Arinc424Identifier))
                    {
                        if (flightRoute.STAR.Identifier != flightRoute.STAR.EnroutePointIdentifier)
                        {
                            // Trailing removal uses a leading space, and Replace again affects
                            // every occurrence in the text.
                            atcRoute.Replace(" " + flightRoute.STAR.Identifier, "");

                            atcRoute.Replace(" " + flightRoute.STAR.Arinc424Identifier, "");
                        }
                    }
                }
            }

            return atcRoute.ToString();
        }

        /// <summary>
        /// Removes the last item only if it is not the direct marker and names a STAR of the
        /// destination airport, by identifier or ARINC 424 identifier. The route's items must not
        /// be null.
        /// </summary>
        private void RemoveSTARFromATCRouteItems(EFlightRoute flightRoute)
        {
            EATCRouteItem star = flightRoute.ATCRouteItems.LastOrDefault();
            if (star == null)
            {
                return;
            }

            if (star.ItemName == FlightRouteControllerTextResources.DCTString)
            {
                return;
            }

            if (!_navigationManager.GetSTARCollection(flightRoute.DestinationAirport.Airport).STARCollection.Any(x => x.Identifier == star.ItemName || x.Arinc424Identifier == star.ItemName))
            {
                return;
            }

            flightRoute.ATCRouteItems.Remove(star);
        }

        /// <summary>
        /// Removes the first item under the same rules for the departure airport's SIDs. The item
        /// is also kept when ATCRouteWithoutSID still starts with its name, so a word that begins
        /// the route without its SID is not removed. The items must not be null.
        /// </summary>
        private void RemoveSIDFromATCRouteItems(EFlightRoute flightRoute)
        {
            EATCRouteItem sid = flightRoute.ATCRouteItems.FirstOrDefault();
            if (sid == null)
            {
                return;
            }

            if (sid.ItemName == FlightRouteControllerTextResources.DCTString)
            {
                return;
            }

            if (!_navigationManager.GetSIDCollection(flightRoute.DepartureAirport.Airport).SIDCollection.Any(x => x.Identifier == sid.ItemName || x.Arinc424Identifier == sid.ItemName))
            {
                return;
            }

            if (flightRoute.ATCRouteWithoutSID.StartsWith(sid.ItemName))
            {
                return;
            }

            flightRoute.ATCRouteItems.Remove(sid);
        }
        
    }
}
