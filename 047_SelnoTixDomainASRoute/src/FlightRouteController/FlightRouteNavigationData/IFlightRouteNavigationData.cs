/*
 * Declares the navigation-data operations a route build draws on. These are SID, missed approach,
 * STAR and approach lookups per airport, and runway validity of a procedure. They also cover lists
 * of SIDs and STARs not to use, the departure time, and creating a navigation-database Route from
 * an ATC string and both airports.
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
    /// <summary>
    /// What callers reach through FlightRouteNavigationData.
    /// </summary>
    public interface IFlightRouteNavigationData
    {
        /// <summary>
        /// Get-only: the contract gives callers no way to change either setting.
        /// </summary>
        bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARs { get; }
        bool ShouldAlwaysConnectApproachesToStars { get; }
        void ChangeDepartureTime(DateTime departureTime);
        List<ESIDSTAR> GetSIDsAndMissedApproachesForAirport(string airportIcaoCode);
        List<ESIDSTAR> GetSTARsForAirport(string airportIcaoCode);
        bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, ERunway runway);
        /// <summary>
        /// The outer dictionary's values have the same type that GetNoUseSidsForAirport returns for
        /// one airport ICAO code and that CreateRoute takes as an argument.
        /// </summary>
        void SetNoUseSids(Dictionary<string, Dictionary<string, List<string>>> noUseSids);
        void SetNoUseStars(Dictionary<string, Dictionary<string, List<string>>> noUseStars);
        /// <summary>
        /// Unlike the collection getters, the not-to-use lists arrive here as arguments rather than
        /// through SetNoUseSids and SetNoUseStars.
        /// </summary>
        global::SelnoTix.NavigationDatabase.Route.Route CreateRoute(string atcRoute, IAirport departureAirport, IAirport destinationAirport, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, IESIDSTARCalculationSpecification sidStarCalculationSpecification);
        bool DoesATCRouteItemsContainSTAR(EFlightRoute flightRoute);
        bool DoesATCRouteContainSTAR(string atcRoute, IAirport departureAirport, IAirport destinationAirport);
        bool DoesATCRouteContainSID(string atcRoute, IAirport departureAirport, IAirport destinationAirport);
        bool DoesATCRouteItemsContainSID(EFlightRoute flightRoute);
        /// <summary>
        /// Each Set method takes both airports while its Get partner takes only one: the departure
        /// airport for SIDs, the destination for STARs and approaches.
        /// </summary>
        void SetSidCollection(IAirport departureAirport, IAirport destinationAirport);
        ESIDCollection GetSIDCollection(IAirport departureAirport);
        void SetStarCollection(IAirport departureAirport, IAirport destinationAirport);
        ESTARCollection GetSTARCollection(IAirport destinationAirport);
        void SetApproachCollection(IAirport departureAirport, IAirport destinationAirport);
        EApproachCollection GetApproachCollection(IAirport destinationAirport);
        Dictionary<string, List<string>> GetNoUseSidsForAirport(string airportIcaoCode);
        Dictionary<string, List<string>> GetNoUseStarsForAirport(string airportIcaoCode);
    }
}
