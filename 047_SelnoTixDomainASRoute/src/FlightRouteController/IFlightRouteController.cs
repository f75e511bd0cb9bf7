/*
 * Declares the route operations offered through FlightRouteController. It creates plain, custom,
 * company, PDP and RCF routes from flight rules, an ATC string or an existing EFlightRoute. It
 * fills and updates a route's ATC items from a string, runways or a chosen departure or arrival
 * procedure. It reads SID, STAR and approach collections, sets SIDs and STARs to avoid and the
 * departure time, and turns route items back into an ATC string.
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
    /// What callers reach through FlightRouteController.
    /// </summary>
    public interface IFlightRouteController
    {
        ESIDCollection GetSidCollection(IAirport departureAirport);
        ESTARCollection GetStarCollection(IAirport destinationAirport);
        EApproachCollection GetApproachCollection(IAirport destinationAirport);
        void SetNoUseSids(Dictionary<string, Dictionary<string, List<string>>> sidsToAvoid);
        void SetNoUseStars(Dictionary<string, Dictionary<string, List<string>>> starsToAvoid);
        void SetDepartureTime(DateTime departureTime);
        /// <summary>
        /// The four overloads differ only in what follows the rules: nothing, a route string, a
        /// string with a persist flag, or a string with a calculation specification. A call with
        /// (rules, string, true) binds to the third and (rules, string, null) to the fourth.
        /// </summary>
        EFlightRoute CreateFlightRoute(IEFlightRules flightRules);
        EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute);
        EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute, bool shouldPersistSIDSTAR);
        EFlightRoute CreateFlightRoute(IEFlightRules flightRules, string atcRoute, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        ECustomFlightRoute CreateCustomFlightRoute(EFlightRoute originalRoute, bool shouldPersistSIDSTAR);
        /// <summary>
        /// The persist flag is spelled shouldPersistSidStar here but shouldPersistSIDSTAR in the
        /// other overloads, which matters to callers that pass it by name.
        /// </summary>
        ECustomFlightRoute CreateCustomFlightRoute(EFlightRoute originalRoute, string atcRoute, bool shouldPersistSidStar);
        ECustomFlightRoute CreateCustomFlightRoute( EFlightRoute originalRoute, string atcRoute, bool shouldPersistSIDSTAR, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        /// <summary>
        /// The trailing bool here is removeAirportsFromAtc, not a persist flag, and the first
        /// argument is flight rules rather than an original route, so overload choice rests on that
        /// first argument's type.
        /// </summary>
        ECustomFlightRoute CreateCustomFlightRoute(IEFlightRules flightRules, string atcRoute, bool removeAirportsFromAtc);
        ECompanyFlightRoute CreateCompanyFlightRoute(IEFlightRules flightRules);
        ECompanyFlightRoute CreateCompanyFlightRoute( IEFlightRules flightRules, string atcRoute, bool shouldPersistSIDSTAR, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        ECompanyFlightRoute CreateCompanyFlightRoute(EFlightRoute originalRoute, string routeId, string routeName, string routeKey, string routeRemarks, bool shouldPersistSIDSTAR);
        EPDPRoute CreatePDPRoute(IEFlightRules flightRules, string atcRoute, string pdpPointIdentifier);
        EPDPRoute CreatePDPRoute(EFlightRoute originalRoute, string pdpPointIdentifier);
        ERCFRoute CreateRCFRoute(IEFlightRules flightRules, string atcRoute, string rcfPointIdentifier);
        /// <summary>
        /// The keep-existing flag comes before the specification here but after it in
        /// UpdateATCRouteItems, so the two calls cannot share an argument order.
        /// </summary>
        void InitializeATCRouteItems(EFlightRoute flightRoute, string atcRoute, bool keepAnyExistingSidstar, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        void UpdateATCRouteItems(EFlightRoute flightRoute, string atcString, IESIDSTARCalculationSpecification sidStarCalculationSpecification, bool keepAnyExistingSidstar);
        void UpdateATCRouteItems(EFlightRoute flightRoute, ERunway departureRunway, ERunway destinationRunway);
        void UpdateATCRouteItemsWithDepartureProcedure(EFlightRoute flightRoute, ISidStarWrapper departureProcedure, SidStarSource source);
        void UpdateATCRouteItemsWithArrivalProcedure(EFlightRoute flightRoute, ISidStarWrapper arrivalProcedure, SidStarSource source);
        void UpdateRouteApproach(EFlightRoute flightRoute);
        bool DoesATCRouteContainSID(string atcRoute, IAirport departureAirport, IAirport destinationAirport);
        bool DoesATCRouteContainSTAR(string atcRoute, IAirport departureAirport, IAirport destinationAirport);
        /// <summary>
        /// The default true values are compiled into each calling site, so a changed default
        /// reaches only callers that are recompiled.
        /// </summary>
        string GetATCRouteFromATCRouteItems(EFlightRoute flightRoute, bool includeSID = true, bool includeSTAR = true);
    }
}
