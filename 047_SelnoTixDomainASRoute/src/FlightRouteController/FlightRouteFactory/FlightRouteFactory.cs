/*
 * Builds the route entities the controller works with (plain, custom, company, PDP and RCF flight
 * routes), either from an ATC route string or by copying an existing route. Most builders follow
 * the same sequence: construct the entity, attach a clone of the flight rules, call
 * InitializeATCRouteItems with a SID/STAR calculation specification, and then hand the raw ATC
 * string to the helper held in FlightRouteHelperLocator.Helper to fill the STAY items. The
 * specification is the default one unless the caller passes its own. That static helper is shared
 * state: it must be assigned before any builder that sets stay items runs, or the call
 * dereferences null. Builders that copy from an existing route take airports, approach, SID and
 * STAR from it, and several also take its stay items instead of reparsing.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;

using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteFactory
{
    /// <summary>
    /// Top-level class without an access modifier, so it is internal to its assembly; it holds no
    /// fields, so calls share nothing except the static helper.
    /// </summary>
    class FlightRouteFactory : IFlightRouteFactory
    {
        /// <summary>
        /// Creates a default flight route.  Default route is defined as a flight route with an empty
        /// ATC route.
        /// </summary>
        /// <param name="controller">Parent controller requesting flight route creation</param>
        /// <param name="flightRules">Flight rules applicable to the flight</param>
        /// <returns>Default flight route</returns>
        public EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules)
        {
            // This overload never calls InitializeATCRouteItems or SetStayItems. Anything beyond
            // the empty ATC string and the cloned rules must come from the constructor or be
            // filled in later by the caller.
            return new EFlightRoute(controller, string.Empty)
            {
                FlightRules = flightRules.Clone(),
            };
        }

        /// <summary>
        /// Creates a new flight route from a given ATC route.  The SID and/or STAR will be calculated from 
        /// the ATC route.
        /// </summary>
        /// <param name="controller">Reference to the parent controller</param>
        /// <param name="flightRules">The flight rules for the new flight route.</param>
        /// <param name="departureAirport">Departure airport for the new flight route.</param>
        /// <param name="destinationAirport">Destination airport for the new flight route.</param>
        /// <param name="atcRoute">ATC route string.</param>
        /// <returns>The new flight route</returns>
        public EFlightRoute CreateFlightRoute(IFlightRouteController controller,
                                              IEFlightRules flightRules,
                                              IAirport departureAirport,
                                              IAirport destinationAirport,
                                              string atcRoute)
        {
            // Persistence of the calculated SID/STAR is always off on this path; the overload
            // taking shouldPersistSIDSTAR is the one that lets the caller turn it on.
            bool shouldPersistSIDSTAR = false;

            var route = new EFlightRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                FlightRules = flightRules.Clone(),
            };

            // The default specification is requested for this route; this overload gives the
            // caller no way to supply a different one.
            var sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();

            // Stay items are parsed afterwards from the raw atcRoute string rather than from the
            // items built here, so both steps read the same input independently.
            route.InitializeATCRouteItems(atcRoute
                                          , shouldPersistSIDSTAR
                                          , sidstarSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(route, atcRoute);

            return route;
        }

        /// <summary>
        /// Same sequence as the airport overload but without airports: the route is built from the
        /// ATC string alone, with persistence off and the default specification.
        /// </summary>
        public EFlightRoute CreateFlightRoute(IFlightRouteController controller,
                                              IEFlightRules flightRules,
                                              string atcRoute)
        {
            var route = new EFlightRoute(controller, atcRoute)
            {
                FlightRules = flightRules.Clone()
            };

            bool shouldPersistSIDSTAR = false;

            var sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            route.InitializeATCRouteItems(atcRoute
                , shouldPersistSIDSTAR
                , sidstarSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(route, atcRoute);

            return route;
        }

        /// <summary>
        /// The only plain-route builder where the caller chooses whether the calculated SID/STAR
        /// are persisted; the specification is still the default one.
        /// </summary>
        public EFlightRoute CreateFlightRoute(IFlightRouteController controller,
                                              IEFlightRules flightRules,
                                              IAirport departureAirport,
                                              IAirport destinationAirport,
                                              string atcRoute,
                                              bool shouldPersistSIDSTAR)
        {
            IESIDSTARCalculationSpecification sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();

            var route = new EFlightRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                FlightRules = flightRules.Clone(),
            };

            route.InitializeATCRouteItems(atcRoute
                                          , shouldPersistSIDSTAR
                                          , sidstarSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(route, atcRoute);

            return route;
        }

        public EFlightRoute CreateFlightRoute(IFlightRouteController controller,
                                              IEFlightRules flightRules,
                                              IAirport departureAirport,
                                              IAirport destinationAirport,
                                              string atcRoute,
                                              IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            // set shouldPersistSIDSTAR to false, overriden by the SIDSTAR calculationspecification anyway
            bool shouldPersistSIDSTAR = false;

            // The specification is checked before anything is built, so a null argument throws a
            // plain System.Exception and no route is created.
            if(sidStarCalculationSpecification == null)
            {
                throw new System.Exception("SIDSTARCalculationSpecification is missing");
            }

            // Both flags are written onto the caller's own specification object, so the caller's
            // instance keeps ForceUseNamedSid and ForceUseNamedStar set to true for any later use
            // as well.
            sidStarCalculationSpecification.ForceUseNamedSid = true;
            sidStarCalculationSpecification.ForceUseNamedStar = true;

            var route = new EFlightRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                FlightRules = flightRules.Clone(),
            };

            route.InitializeATCRouteItems(atcRoute
                                          , shouldPersistSIDSTAR
                                          , sidStarCalculationSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(route, atcRoute);

            return route;
        }

        public EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport)
        {
            // Builds a route from the two airports only, with no route text from the caller.
            IESIDSTARCalculationSpecification sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();

            //create a default flight route by just setting the airports and flight rules
            var route = new EFlightRoute(departureAirport, destinationAirport, controller, string.Empty)
            {
                FlightRules = flightRules.Clone()
            };

            bool shouldPersistSIDSTAR = false;
            // The constructor receives an empty ATC string while InitializeATCRouteItems receives
            // the direct-to indicator text. SetStayItems is not called because there is no route
            // text to read stays from.
            route.InitializeATCRouteItems(FlightRouteControllerTextResources.DCTString,
                                          shouldPersistSIDSTAR,
                                          sidstarSpecification);

            return route;


        }

        public ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, bool shouldPersistSIDSTAR)
        {
            // OriginalRoute is left null when the source is a company route, so a custom route
            // never points back at one; any other source is kept as the original. The constructor
            // gets the source's OriginalAtcRoute, and ATCStayItems is assigned the source's value
            // directly rather than reparsed.
            var customRoute = new ECustomFlightRoute(controller, originalRoute.OriginalAtcRoute)
            {
                OriginalRoute = (originalRoute is ECompanyFlightRoute ? null : originalRoute),
                DepartureAirport = originalRoute.DepartureAirport,
                DestinationAirport = originalRoute.DestinationAirport,
                RouteSource = ERouteSource.CustomRouteSource,
                Approach = originalRoute.Approach,
                FlightRules = originalRoute.FlightRules.Clone(),
                ATCStayItems = originalRoute.ATCStayItems
            };

            // SID and STAR are copied with their source markers so they are already on the route
            // when InitializeATCRouteItems runs below.
            customRoute.SetSID(originalRoute.SID, originalRoute.SidSource);
            customRoute.SetSTAR(originalRoute.STAR, originalRoute.StarSource);

            IESIDSTARCalculationSpecification sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            // Items come from the source's current ATCRoute, which need not match the
            // OriginalAtcRoute given to the constructor.
            customRoute.InitializeATCRouteItems(originalRoute.ATCRoute
                                               , shouldPersistSIDSTAR
                                               , sidstarSpecification);

            return customRoute;
        }

        public ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, string atcRoute, bool shouldPersistSidStar)
        {
            // Same copy as above, except that the source's stay items are not taken over; both
            // items and stay items are rebuilt from the supplied atcRoute.
            var customRoute = new ECustomFlightRoute(controller, originalRoute.OriginalAtcRoute)
            {
                OriginalRoute = (originalRoute is ECompanyFlightRoute ? null : originalRoute),
                DepartureAirport = originalRoute.DepartureAirport,
                DestinationAirport = originalRoute.DestinationAirport,
                RouteSource = ERouteSource.CustomRouteSource,
                Approach = originalRoute.Approach,
                FlightRules = originalRoute.FlightRules.Clone()
            };

            customRoute.SetSID(originalRoute.SID, originalRoute.SidSource);
            customRoute.SetSTAR(originalRoute.STAR, originalRoute.StarSource);

            IESIDSTARCalculationSpecification sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            // Here the caller decides persistence, but the specification is still the default one.
            customRoute.InitializeATCRouteItems(atcRoute
                                                , shouldPersistSidStar
                                                , sidstarSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(customRoute, atcRoute);

            return customRoute;
        }

        public ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller,
                                                          EFlightRoute originalRoute,
                                                          string atcRoute,
                                                          bool shouldPersistSIDSTAR,
                                                          IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            // A null specification throws before anything is built. Unlike the plain-route
            // overload that takes a specification, this one leaves the caller's ForceUseNamed
            // flags as they were set.
            if(sidStarCalculationSpecification == null)
            {
                throw new System.Exception("SIDSTARCalculationSpecification is missing");
            }

            var customRoute = new ECustomFlightRoute(controller, originalRoute.OriginalAtcRoute)
            {
                OriginalRoute = (originalRoute is ECompanyFlightRoute ? null : originalRoute),
                DepartureAirport = originalRoute.DepartureAirport,
                DestinationAirport = originalRoute.DestinationAirport,
                RouteSource = ERouteSource.CustomRouteSource,
                Approach = originalRoute.Approach,
                FlightRules = originalRoute.FlightRules.Clone()
            };

            customRoute.SetSID(originalRoute.SID, originalRoute.SidSource);
            customRoute.SetSTAR(originalRoute.STAR, originalRoute.StarSource);

            // The caller's specification and persistence flag are passed straight through.
            customRoute.InitializeATCRouteItems(atcRoute, shouldPersistSIDSTAR, sidStarCalculationSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(customRoute, atcRoute);

            return customRoute;
        }

        /// <summary>
        /// Creates a new ECustomFlightRoute from the supplied ATC route string.
        /// </summary>
        /// <param name="controller">Parent controller requesting creation of the route</param>
        /// <param name="flightRules">The flight rules to use for the route</param>
        /// <param name="departureAirport">The flight's departure airport</param>
        /// <param name="destinationAirport">The flight's destination airport</param>
        /// <param name="atcRoute">ATC route string to parse and convert into the flight route</param>
        /// <param name="removeAirportsFromAtc">Determines if airport indiators are first removed from the ATC route.</param>
        /// <returns>Flight route built from the ATC string using the factory's current settings</returns>
        public ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller,
                                                               IEFlightRules flightRules,
                                                               IAirport departureAirport,
                                                               IAirport destinationAirport,
                                                               string atcRoute,
                                                               bool removeAirportsFromAtc)
        {
            // Returns null rather than throwing when either airport is missing or the ATC string
            // is null or empty, so callers must check the result.
            if(departureAirport == null || destinationAirport == null ||
               string.IsNullOrEmpty(atcRoute))
            {
                return null;
            }

            var theAtcRoute = atcRoute;
            if(removeAirportsFromAtc)
            {
                // Example: with departure ABCD, destination WXYZ and route "ABCD P1 DCT P2 WXYZ",
                // RemoveCityPair yields "P1 DCT P2" before parsing.
                theAtcRoute = FlightRouteHelper.FlightRouteHelperLocator.Helper.RemoveCityPair(departureAirport, destinationAirport, atcRoute);
            }

            // Builds an intermediate plain route with the default specification, no persistence
            // and stay items from theAtcRoute, then marks it as a custom source. It is then copied
            // into the custom route with persistence off. Being created directly as an
            // EFlightRoute, the intermediate becomes the custom route's OriginalRoute.
            var originalRoute = this.CreateFlightRoute(controller, flightRules, departureAirport, destinationAirport, theAtcRoute);
            originalRoute.RouteSource = ERouteSource.CustomRouteSource;

            return this.CreateCustomFlightRoute(controller, originalRoute, false);
        }

        public ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller, IEFlightRules flightRules)
        {
            // Empty company route, mirroring the first plain-route builder: only the ATC string
            // and the cloned rules are set.
            return new ECompanyFlightRoute(controller, string.Empty)
            {
                FlightRules = flightRules.Clone()
            };
        }

        public ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller,
                                                                 IEFlightRules flightRules,
                                                                 IAirport departureAirport,
                                                                 IAirport destinationAirport,
                                                                 string atcRoute,
                                                                 bool shouldPersistSIDSTAR,
                                                                 IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            // A null specification throws before building; otherwise it is used as given and not
            // modified.
            if(sidStarCalculationSpecification == null)
            {
                throw new System.Exception("SIDSTARCalculationSpecification is missing");
            }

            var companyRoute = new ECompanyFlightRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                FlightRules = flightRules.Clone(),
            };

            // Initialisation runs before the stay items are parsed from the same raw string, as in
            // the plain-route builders.
            companyRoute.InitializeATCRouteItems(atcRoute
                                                 , shouldPersistSIDSTAR
                                                 , sidStarCalculationSpecification);

            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(companyRoute, atcRoute);

            return companyRoute;
        }

        public ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller, 
                                                            EFlightRoute originalRoute, 
                                                            string routeId, 
                                                            string routeName, 
                                                            string routeKey,
                                                            string routeRemarks,
                                                            bool shouldPersistSIDSTAR)
        {
            // Unlike the custom copies, the constructor here gets the source's current ATCRoute,
            // and no OriginalRoute is assigned. Stay items are taken from the source rather than
            // reparsed.
            var companyRoute = new ECompanyFlightRoute(controller, originalRoute.ATCRoute)
            {
                DepartureAirport = originalRoute.DepartureAirport,
                DestinationAirport = originalRoute.DestinationAirport,
                RouteSource = ERouteSource.CompanyRouteSource,
                Approach = originalRoute.Approach,
                FlightRules = originalRoute.FlightRules.Clone(),
                ATCStayItems = originalRoute.ATCStayItems,
                RouteName = routeName
            };

            // Type and variant are both derived from routeId by the route's own methods, and
            // SetFMSId is called only after both have been stored.
            companyRoute.RouteType = companyRoute.SetRouteType(routeId);
            companyRoute.RouteVariant = companyRoute.SetRouteVariant(routeId);
            companyRoute.SetFMSId();
            companyRoute.RouteKey = routeKey;
            companyRoute.RouteRemarks = routeRemarks;

            companyRoute.SetSID(originalRoute.SID, originalRoute.SidSource);
            companyRoute.SetSTAR(originalRoute.STAR, originalRoute.StarSource);

            // The default specification is used because this overload accepts none; only the
            // persistence flag comes from the caller.
            IESIDSTARCalculationSpecification sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            companyRoute.InitializeATCRouteItems(originalRoute.ATCRoute, shouldPersistSIDSTAR, sidstarSpecification);

            return companyRoute;
        }

        public Route_entities.EPDPRoute CreatePDPRoute(IFlightRouteController controller, EFlightRoute originalRoute, string pdpPointIdentifier)
        {
            // The PDP copy keeps OriginalRoute for every source type, company routes included. It
            // also carries over the flight level, which the custom copies do not.
            var pdpRoute = new Route_entities.EPDPRoute(controller, originalRoute.OriginalAtcRoute)
            {
                FlightLevel = originalRoute.FlightLevel,
                OriginalRoute = originalRoute,
                DepartureAirport = originalRoute.DepartureAirport,
                DestinationAirport = originalRoute.DestinationAirport,
                RouteSource = ERouteSource.CustomRouteSource,
                Approach = originalRoute.Approach,
                PDPPoint = pdpPointIdentifier,
                FlightRules = originalRoute.FlightRules.Clone(),
                ATCStayItems = originalRoute.ATCStayItems
            };

            pdpRoute.SetSID(originalRoute.SID, originalRoute.SidSource);
            pdpRoute.SetSTAR(originalRoute.STAR, originalRoute.StarSource);

            // Persistence of the calculated SID/STAR is always off for PDP routes.
            bool shouldPersistSIDSTAR = false;

            var sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            // Items come from the source's ATCRoute and SetStayItems is not called, since the stay
            // items were copied above.
            pdpRoute.InitializeATCRouteItems(originalRoute.ATCRoute
                                             , shouldPersistSIDSTAR
                                             , sidstarSpecification);

            return pdpRoute;
        }

        public Route_entities.EPDPRoute CreatePDPRoute(IFlightRouteController controller,
                                                        IAirport departureAirport,
                                                        IAirport destinationAirport,
                                                        IEFlightRules flightRules,
                                                        string atcRoute,
                                                        string pdpPointIdentifier)
        {
            // Built from raw text: airports and ATC string go to the constructor, and no approach,
            // SID or STAR is copied because there is no source route.
            var pdpRoute = new Route_entities.EPDPRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                RouteSource = ERouteSource.CustomRouteSource,
                PDPPoint = pdpPointIdentifier,
                FlightRules = flightRules.Clone(),
            };

            bool shouldPersistSIDSTAR = false;

            var sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            // Default specification and no persistence, followed by stay items parsed from the
            // same raw atcRoute.
            pdpRoute.InitializeATCRouteItems(atcRoute
                                             , shouldPersistSIDSTAR
                                             , sidstarSpecification);
            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(pdpRoute, atcRoute);

            return pdpRoute;
        }

        /// <summary>
        /// Creates a route through an RCF point
        /// </summary>
        /// <param name="controller">Parent controller</param>
        /// <param name="flightRules">The flight rules to use for the route</param>
        /// <param name="departureAirport">The flight's departure airport</param>
        /// <param name="destinationAirport">The flight's destination airport</param>
        /// <param name="atcRoute">ATC route string to parse and convert into the flight route</param>
        /// <param name="rcfPointIdentifier">The identifier of the point on the RCF route (eg. CHG)</param>
        /// <returns>The new RCF route</returns>
        public Route_entities.ERCFRoute CreateRCFRoute(IFlightRouteController controller,
                                                        IAirport departureAirport,
                                                        IAirport destinationAirport,
                                                        IEFlightRules flightRules,
                                                        string atcRoute,
                                                        string rcfPointIdentifier)
        {
            // Flight rules are cloned onto this route, as with the other routes.
            var rcfRoute = new Route_entities.ERCFRoute(departureAirport, destinationAirport, controller, atcRoute)
            {
                RouteSource = ERouteSource.CustomRouteSource,
                RCFPoint = rcfPointIdentifier,
                FlightRules = flightRules.Clone(),
            };

            // As in the PDP builder, persistence is off and the default specification is used. The
            // RCF point identifier is only stored on the route and is not checked against the
            // route text here.
            bool shouldPersistSIDSTAR = false;

            var sidstarSpecification = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            rcfRoute.InitializeATCRouteItems(atcRoute
                                             , shouldPersistSIDSTAR
                                             , sidstarSpecification);
            // set stay items
            FlightRouteHelper.FlightRouteHelperLocator.Helper.SetStayItems(rcfRoute, atcRoute);

            return rcfRoute;
        }
    }
}
