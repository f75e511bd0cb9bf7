/*
 * Filters candidate airports in two ways. The first checks whether an airport's longest runway
 * exceeds the aircraft type's minimum. The second checks whether the airport lies within a buffer
 * around the route's spatial path. Both return a new list, and both return early with an empty
 * list when there is nothing to test.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASUnits.Length;
using Microsoft.SqlServer.Types;
using System.Data.SqlTypes;

namespace SelnoTix.Domain.ASFlight.Mediator.ExtensionMethods
{
	public static class AdequateAirportExtensionMethods
	{
        /// <summary>
        /// Keeps airports that have position and runway data and whose LongestRunwayLength,
        /// multiplied by 100 and read as feet, is strictly greater than MinRunwayLength. For
        /// example, 80 becomes 8000 feet, which passes a 7000-foot minimum but not an 8000-foot
        /// one.
        /// </summary>
        public static IEnumerable<IAirport> ApplyRunWayRule(this IEnumerable<IAirport> airports, IEFlightSpecification flightSpec)
		{
            var list = new List<IAirport>();

            if (airports == null || !airports.Any())
                return list;

            list = airports.Where(airport => airport != null &&
                                             airport.Position != null &&
                                             airport.Runways != null &&
                                             ASLength.Create<Feet>(airport.LongestRunwayLength * 100) > flightSpec.Aircraft.Type.MinRunwayLength).ToList();

            return list;
		}

        public static IEnumerable<IAirport> ApplyInsideFlightPathRule(this IEnumerable<IAirport> airports, EFlightRoute route, double bufferDistanceInMeters)
        {
            var list = new List<IAirport>();

            // Returns an empty list when the route lacks either end airport or when no airports
            // are given.
            if (route == null || route.DepartureAirport == null || route.DestinationAirport == null || airports.Count() == 0)
                return list;

            SqlGeography routePath = route.GetSpatialPath();
            if (routePath == null || !routePath.STIsValid())
                return list;

            // STBuffer widens the path by bufferDistanceInMeters into an area. Each airport
            // position is turned into a WKT point and kept only if it intersects that area.
            SqlGeography bufferedFlightPath = routePath.STBuffer(bufferDistanceInMeters);
            list = airports.Where(airport => airport != null &&
                                             airport.Position != null &&
                                             bufferedFlightPath.STIntersects(
                                                SqlGeography.Parse(new ASPoint(airport.Position).ToWKTString()))
                                            .IsTrue)
                            .ToList();

            return list;
        }
	}
}
