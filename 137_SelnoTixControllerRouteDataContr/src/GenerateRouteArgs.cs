/*
 * Immutable bundle of inputs handed to a route fetcher's background worker as the DoWork argument.
 * The constructor copies every value into a get-only property. The CFMU fetcher reads the
 * airports, flight level, time, aircraft, flight rules and type of flight. The company fetcher
 * reads the airports, flight level, aircraft, AllRouteTypes and MelMaxFlightlevel.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Controller.RouteDataController
{
    public class GenerateRouteArgs
    {
        /// <summary>
        /// AllRouteTypes defaults to false, which makes the company fetcher filter by the
        /// aircraft's route type. MelMaxFlightlevel defaults to null, which disables its MEL flight
        /// level filter.
        /// </summary>
        public GenerateRouteArgs(IUser user,EAirport departureAirport, 
                                 EAirport destinationAirport,
                                 int flightlevel, 
                                 EAircraft aircraft, 
                                 DateTime departureTime, 
                                 IEFlightRules flightRules, 
                                 IEATCTypeOfFlight typeOfFlight, 
                                 bool allRouteTypes=false, 
                                 int? melMaxFlightlevel=null)
        {
            DepartureAirport = departureAirport;
            DestinationAirport = destinationAirport;
            Flightlevel = flightlevel;
            Aircraft = aircraft;
            DepartureTime = departureTime;
            AllRouteTypes = allRouteTypes;
            MelMaxFlightlevel = melMaxFlightlevel;
            FlightRules = flightRules;
            TypeOfFlight = typeOfFlight;
            User = user;
        }
        /// <summary>
        /// Stored with the other inputs; neither fetcher's DoWork reads it.
        /// </summary>
        public IUser User { get; }

        public EAirport DepartureAirport { get; }

        public EAirport DestinationAirport { get; }

        public int Flightlevel { get; }

        public int? MelMaxFlightlevel { get; }

        public EAircraft Aircraft { get; }

        public DateTime  DepartureTime { get; }
        public bool AllRouteTypes { get; }
        public IEFlightRules FlightRules { get; }
        public IEATCTypeOfFlight TypeOfFlight { get; }
    }
}
