/*
 * Declares the builders a controller uses for plain, custom, company, PDP and RCF flight routes.
 * Overloads differ in their starting point: either flight rules with optional departure and
 * destination airports and an ATC route string, or an existing EFlightRoute. They also differ in
 * whether they take a shouldPersistSIDSTAR flag or a SID/STAR calculation specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteFactory
{
    /// <summary>
    /// What callers reach through FlightRouteFactory.
    /// </summary>
    public interface IFlightRouteFactory
    {
        /// <summary>
        /// Starts from flight rules alone, with neither airports nor an ATC route.
        /// </summary>
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules);
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport, string atcRoute);
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, string atcRoute);
        /// <summary>
        /// Takes the airports-and-ATC-route arguments again, plus the shouldPersistSIDSTAR flag.
        /// </summary>
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport, string atcRoute, bool shouldPersistSIDSTAR);
        /// <summary>
        /// Takes the same arguments, with a SID/STAR calculation specification in place of the
        /// flag.
        /// </summary>
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport, string atcRoute, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        EFlightRoute CreateFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport);
        /// <summary>
        /// Starts from an existing EFlightRoute; the next two overloads also pass an ATC route.
        /// </summary>
        ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, bool shouldPersistSIDSTAR);
        ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, string atcRoute, bool shouldPersistSidStar);
        ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, string atcRoute, bool shouldPersistSIDSTAR, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        /// <summary>
        /// The only custom-route overload built from flight rules and airports instead of a route,
        /// and the only one taking removeAirportsFromAtc.
        /// </summary>
        ECustomFlightRoute CreateCustomFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport, string atcRoute, bool removeAirportsFromAtc);
        ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller, IEFlightRules flightRules);
        ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller, IEFlightRules flightRules, IAirport departureAirport, IAirport destinationAirport, string atcRoute, bool shouldPersistSIDSTAR, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        /// <summary>
        /// The company overload that starts from an existing route, which also takes id, name, key
        /// and remarks.
        /// </summary>
        ECompanyFlightRoute CreateCompanyFlightRoute(IFlightRouteController controller, EFlightRoute originalRoute, string routeId, string routeName, string routeKey, string routeRemarks, bool shouldPersistSIDSTAR);
        /// <summary>
        /// Both PDP overloads take the point identifier as a string, one from an existing route,
        /// the other from airports, rules and an ATC route.
        /// </summary>
        Route_entities.EPDPRoute CreatePDPRoute(IFlightRouteController controller, EFlightRoute originalRoute, string pdpPointIdentifier);
        Route_entities.EPDPRoute CreatePDPRoute(IFlightRouteController controller, IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, string atcRoute, string pdpPointIdentifier);
        /// <summary>
        /// Takes the second PDP overload's arguments, with an RCF point identifier in place of the
        /// PDP one.
        /// </summary>
        Route_entities.ERCFRoute CreateRCFRoute(IFlightRouteController controller, IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, string atcRoute, string rcfPointIdentifier);
    }
}
