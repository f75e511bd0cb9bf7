/*
 * FindRoutes fills one request and gets the reply back directly from the service obtained through
 * WebServiceFactoryFacade. The user captured by the constructor supplies the account name in the
 * credentials, and ToFlightRule and ToFlightType map the program's rule and flight-type objects
 * onto the service's enums. ConvertRoute then cleans each kept ATC string with the Parsing helpers
 * and picks the level for each record.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference;
using GeneratedRoute = SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference.Route;
using RequestAirport = SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference.Airport;
using RequestAircraft = SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference.Aircraft;
using SelnoTix.NavigationDatabase.Interfaces;
using static SelnoTix.Business.Logic.Aviation.Route.Parsing;

namespace SelnoTix.Domain.ASRoute.Mediator.Adapters
{
    /// <summary>
    /// Asks the route generation service for routes between two airports for the aircraft, its rules, type of
    /// flight, level and departure time, and turns them into the program's stored-route records.
    /// </summary>
    public class CFMURoutesGenerator
    {
        /// <summary>
        /// Set only in the constructor; read on every FindRoutes call for the account name.
        /// </summary>
        private readonly global::ASInterfaces.UserInterfaces.IUser m_User;

        /// <summary>
        /// The argument is passed by ref but only read, so the field keeps the IUser the caller's
        /// variable held at construction, and a caller must pass an assignable variable rather than
        /// an expression.
        /// </summary>
        public CFMURoutesGenerator(ref global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
        }

        /// <summary>
        /// At most maxNumberOfRoutes routes, in the service's order. A reply that names an error throws
        /// CFMUInputRouteGenerationException with the service's text.
        /// </summary>
        public List<clsStoredRoute> FindRoutes(IAirport departureAirport, IAirport destinationAirport, IEAircraft aircraft,
            IEFlightRules flightRules, IEATCTypeOfFlight flightType, int flightlevel, DateTime departureTime, int maxNumberOfRoutes)
        {
            // Rules and type of flight may be null, but the aircraft, its type, both airports and
            // the user's account are dereferenced here and throw NullReferenceException before any
            // call. maxNumberOfRoutes goes out as NumberOfRoutes and flightlevel as the maximum
            // cruise level.
            var request = new Request
            {
                NumberOfRoutes = maxNumberOfRoutes,
                Credentials = new Credentials { CustomerName = m_User.CurrentAccount.Name },
                Aircraft = new RequestAircraft { TailNumber = aircraft.TailNumber, TypeOfAircraft = aircraft.Type.ICAOId },
                DepartureAirport = new RequestAirport { Icao = departureAirport.Identifier, Latitude = departureAirport.Position.Latitude, Longitude = departureAirport.Position.Longitude },
                DestinationAirport = new RequestAirport { Icao = destinationAirport.Identifier, Latitude = destinationAirport.Position.Latitude, Longitude = destinationAirport.Position.Longitude },
                FlightTime = new FlightTime { ScheduledTimeOfDeparture = departureTime },
                FlightSpecification = new FlightSpecification
                {
                    DistanceConfiguration = DistanceConfiguration.Distance,
                    FlightLevelConfiguration = new FlightLevelConfiguration { MaxCruiseFlightLevel = flightlevel },
                    FlightRule = ToFlightRule(flightRules),
                    FlightType = ToFlightType(flightType)
                }
            };

            var response = WebServiceFactoryFacade.GetGenerateRouteService().GetRoutes(request);
            // Any non-empty error text throws even when routes came back with it; a null or empty
            // text counts as success.
            if (!string.IsNullOrEmpty(response.ErrorMessage))
                throw new CFMUInputRouteGenerationException(response.ErrorMessage);

            // A null route array becomes empty, and null entries are dropped before Take so they
            // do not use up the limit. Routes [A, null, B, C] with maxNumberOfRoutes 2 give A and
            // B; a limit of 0 or less gives an empty list.
            return (response.Routes ?? new GeneratedRoute[0])
                .Where(route => route != null)
                .Take(maxNumberOfRoutes)
                .Select(route => ConvertRoute(departureAirport, destinationAirport, flightlevel, route))
                .ToList();
        }

        /// <summary>
        /// The level of the route's leading speed/level group wins over the requested one; the group itself and
        /// line breaks are taken out of the route.
        /// </summary>
        private static clsStoredRoute ConvertRoute(IAirport departureAirport, IAirport destinationAirport, int flightlevel, GeneratedRoute route)
        {
            // The level lookup gets an empty string in place of a null ATC route; when it finds no
            // level, FL falls back to the requested one as text, so 350 becomes "350".
            var initialFlightlevel = GetInitialFlightlevelFromATCString(route.ATCRoute ?? string.Empty);
            return new clsStoredRoute
            {
                Adep = departureAirport.Identifier,
                Dest = destinationAirport.Identifier,
                FL = string.IsNullOrEmpty(initialFlightlevel) ? flightlevel.ToString() : initialFlightlevel,
                Route = RemoveCRLFFromATCString(RemoveSpeedFlightlevelFromStartOfAtcString(route.ATCRoute))
            };
        }

        private static FlightRule ToFlightRule(IEFlightRules flightRules)
        {
            // A null rules object gives a null ShortName and so falls to IFR, as does any unlisted
            // or differently cased name such as "v".
            switch (flightRules?.ShortName)
            {
                case "V": return FlightRule.VFR;
                case "Y": return FlightRule.IFRTHENVFR;
                case "Z": return FlightRule.VFRTHENIFR;
                default: return FlightRule.IFR;
            }
        }

        private static FlightType ToFlightType(IEATCTypeOfFlight flightType)
        {
            // A missing type of flight maps to N_A, the same value the switch gives any type it
            // does not list.
            if (flightType == null)
                return FlightType.N_A;
            switch (flightType.Type)
            {
                case IEATCTypeOfFlightEnum.ScheduledTransport: return FlightType.SCHEDULED;
                case IEATCTypeOfFlightEnum.NonScheduledTransport: return FlightType.NON_SCHEDULED;
                case IEATCTypeOfFlightEnum.Military: return FlightType.MILITARY;
                default: return FlightType.N_A;
            }
        }
    }

    /// <summary>
    /// The route generation service could not make routes from the request; the message is the service's.
    /// </summary>
    public class CFMUInputRouteGenerationException : Exception
    {
        /// <summary>
        /// Only the service's message is kept; no inner exception is attached.
        /// </summary>
        public CFMUInputRouteGenerationException(string message) : base(message)
        {
        }
    }
}
