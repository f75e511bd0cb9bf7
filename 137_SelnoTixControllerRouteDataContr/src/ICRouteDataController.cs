using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// The route data controller as its route factories see it: the leg they fetch routes for and
    /// the callbacks through which they hand routes and errors back.
    /// </summary>
    public interface ICRouteDataController
    {
        IUser User { get; }
        IEFlightSpecification FlightSpecification { get; }
        IAirport DepartureAirport { get; }
        ERunway DepartureRunway { get; }
        IAirport DestinationAirport { get; }
        ERunway DestinationRunway { get; }
        int Flightlevel { get; }
        int? MelMaxFlightlevel { get; }
        DateTime DepartureTime { get; }
        bool ShowAllRouteTypes { get; }
        string WhereDoTheRoutesGoTo { get; }

        IEFlightRules GetFlightRules();
        void RemoveInappropriateSidStarForRoute(IEFlightRoute flightRoute);

        void OnUpdatingRoutes(RouteFactory routeFactory);
        void OnRouteAdded(RouteFactory routeFactory, EFlightRoute route);
        void OnRoutesUpdated(RouteFactory routeFactory);
        void OnRouteGenerationException(RouteFactory sender, Exception ex);
        void OnExceptionoccurred(ASException ex);
    }
}
