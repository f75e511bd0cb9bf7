/*
 * Declares, with no code of its own, the route-text operations offered through FlightRouteHelper.
 * Its members take an ATC route string, an EFlightRoute, or both airports with a route string.
 * They either return a string, a flag, a point identifier or an EATCRouteItemCollection, or return
 * nothing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper
{
    /// <summary>
    /// What callers reach through FlightRouteHelper.
    /// </summary>
    public interface IFlightRouteHelper
    {
        EATCRouteItemCollection GetRouteItemsFromATCString(string atcRoute);
        bool DoesAtcRouteStartWithDirectLeg(string atcRoute);
        bool DoesAtcRouteEndWithDirectLeg(string atcRoute);
        void OutputRouteItemsToLog(EFlightRoute flightRoute);
        void SetStayItems(EFlightRoute flightRoute, string atcRoute);
        /// <summary>
        /// Whether the route holds a SID or a STAR is passed in as two flags beside flightRoute;
        /// GetLastPointId takes the same pair in the same order.
        /// </summary>
        string GetFirstPointId(EFlightRoute flightRoute, bool flightRouteContainsSid, bool flightRouteContainsStar);
        string GetLastPointId(EFlightRoute flightRoute, bool flightRouteContainsSid, bool flightRouteContainsStar);
        string RemoveDCTFromStartOfAtcRoute(string atcRoute);
        void RemoveDCTFromEndOfRoute(EFlightRoute flightRoute);
        string RemoveCityPair(IAirport departureAirport, IAirport destinationAirport, string atcRoute);
    }
}
