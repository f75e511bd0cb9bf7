// Stand-in back-end (see Program.cs): the border intersection service. The route (departure, the
// points of the ATC route that data/borderpoints.txt knows, destination) is laid as great-circle
// legs over the country and FIR shapes of data/borderareas.txt (or over the FIR shapes the request
// brings); the geometry is done by the SqlGeography stand-in. Each crossing of a shape's boundary
// becomes a border intersection point with the areas it leaves and enters; a point in no country
// lies in "International" airspace.
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using Microsoft.SqlServer.Types;
using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class BorderIntersectionStandIn : IBorderIntersection
    {
        private const double MetresPerNM = 1852;
        private readonly DataFiles m_Data;

        public BorderIntersectionStandIn(DataFiles data)
        {
            m_Data = data;
        }

        private class Area
        {
            public Airspace Airspace;
            public SqlGeography Shape;
        }

        private class RoutePoint
        {
            public string Id;
            public SqlGeography Position;
            public string SegmentToNext;
            public double Distance;
        }

        public BorderIntersectionResponse CalculateBorderIntersection(BorderIntersectionRequest request)
        {
            var flight = request.FlightSpecification ?? throw Invalid("The request holds no flight specification.");
            var known = m_Data.Rows("borderpoints").ToDictionary(r => r[0], r => SqlGeography.Point(Number(r[1]), Number(r[2]), 4326), StringComparer.OrdinalIgnoreCase);
            var route = Route(flight, known);

            var areas = m_Data.Rows("borderareas").Select(r => new Area { Airspace = r[0] == "FIR" ? (Airspace)new FIR { ICAOCode = r[1], Name = r[2] } : new NationalAirspace { CountryCode = r[1], CountryName = r[2], Name = r[2] }, Shape = SqlGeography.Parse(new SqlString(r[3])) }).ToList();
            var countries = areas.Where(a => a.Airspace is NationalAirspace).ToList();
            bool firsAsked = request.FirsToCalculateIntersections != null && request.FirsToCalculateIntersections.Length > 0;
            var firs = firsAsked && !request.CalculateAllFIRIntersections
                ? request.FirsToCalculateIntersections.Select(f => new Area { Airspace = f, Shape = SqlGeography.Parse(new SqlString(f.Shape)) }).ToList()
                : areas.Where(a => a.Airspace is FIR).ToList();

            double total = route.Last().Distance;
            var points = new List<IntersectionPoint>();
            for (int i = 0; i < route.Count; i++)
            {
                var p = route[i];
                var country = (NationalAirspace)At(countries, p.Position) ?? International();
                var fir = (FIR)At(firs, p.Position);
                if (i == 0 || i == route.Count - 1)
                    points.Add(new StartEndPoint { IntersectionNodeType = IntersectionNodeType.Airport, FIR = fir?.ICAOCode, InAirspace = country });
                else
                    points.Add(new InputPoint { IntersectionNodeType = IntersectionNodeType.WayPoint, Id = p.Id, CountryCode = country.CountryCode, CountryName = country.CountryName, FIR = fir?.ICAOCode, SegmentToNextPoint = p.SegmentToNext });
                Place(points.Last(), p.Position, p.Distance, total);

                if (i + 1 < route.Count)
                {
                    var crossings = new List<IntersectionPoint>();
                    if (request.CalculateCountryBorderIntersections)
                        crossings.AddRange(Crossings(p, route[i + 1], countries, IntersectionNodeType.CountryIntersection, International(), total));
                    if (request.CalculateAllFIRIntersections || firsAsked)
                        crossings.AddRange(Crossings(p, route[i + 1], firs, IntersectionNodeType.FirIntersection, null, total));
                    points.AddRange(crossings.OrderBy(c => c.DistanceFromStart));
                }
            }

            m_Data.Record("border-requests", request.PPSName, request.PPSUserName, flight.DepartureAirport, flight.DestinationAirport, flight.ATCRoute, points.OfType<BorderIntersectionPoint>().Count());
            return new BorderIntersectionResponse { Success = true, IntersectionPoints = points.ToArray() };
        }

        /// <summary>
        /// Departure, the route's known points (each with the airway or DCT that follows it) and
        /// destination, with their distances from the start along the legs.
        /// </summary>
        private static List<RoutePoint> Route(FlightSpecification flight, Dictionary<string, SqlGeography> known)
        {
            var route = new List<RoutePoint> { new RoutePoint { Id = flight.DepartureAirport, Position = Known(known, flight.DepartureAirport) } };
            foreach (string token in (flight.ATCRoute ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (known.TryGetValue(token, out var position))
                    route.Add(new RoutePoint { Id = token.ToUpperInvariant(), Position = position });
                else
                    route.Last().SegmentToNext = token;
            }
            route.Add(new RoutePoint { Id = flight.DestinationAirport, Position = Known(known, flight.DestinationAirport) });
            for (int i = 1; i < route.Count; i++)
                route[i].Distance = route[i - 1].Distance + route[i - 1].Position.STDistance(route[i].Position).Value / MetresPerNM;
            return route;
        }

        private static IEnumerable<IntersectionPoint> Crossings(RoutePoint from, RoutePoint to, List<Area> areas, IntersectionNodeType kind, Airspace outside, double total)
        {
            var leg = SqlGeography.STLineFromText(new SqlChars(FormattableString.Invariant($"LINESTRING({from.Position.Long.Value} {from.Position.Lat.Value}, {to.Position.Long.Value} {to.Position.Lat.Value})")), 4326);
            var found = new List<SqlGeography>();
            foreach (var area in areas)
            {
                var cut = leg.STIntersection(area.Shape.RingN(1));
                for (int n = 1; !cut.IsNull && n <= cut.STNumPoints().Value; n++)
                {
                    var p = cut.STPointN(n);
                    if (!found.Any(f => f.STDistance(p).Value < 100))
                        found.Add(p);
                }
            }
            foreach (var p in found)
            {
                double along = from.Position.STDistance(p).Value / MetresPerNM, legLength = to.Distance - from.Distance;
                var exit = At(areas, Offset(from, to, p, -0.5 / legLength)) ?? outside;
                var entry = At(areas, Offset(from, to, p, 0.5 / legLength)) ?? outside;
                if (exit?.Name == entry?.Name)
                    continue;
                var crossing = new BorderIntersectionPoint { IntersectionNodeType = kind, Exit = exit, Entry = entry };
                Place(crossing, p, from.Distance + along, total);
                yield return crossing;
            }
        }

        /// <summary>A point a fraction of the leg before (negative) or after the given one.</summary>
        private static SqlGeography Offset(RoutePoint from, RoutePoint to, SqlGeography p, double fraction)
        {
            return SqlGeography.Point(p.Lat.Value + fraction * (to.Position.Lat.Value - from.Position.Lat.Value), p.Long.Value + fraction * (to.Position.Long.Value - from.Position.Long.Value), 4326);
        }

        private static Airspace At(List<Area> areas, SqlGeography point)
        {
            return areas.FirstOrDefault(a => a.Shape.STIntersects(point).IsTrue)?.Airspace;
        }

        private static void Place(IntersectionPoint point, SqlGeography position, double distance, double total)
        {
            point.Coordinate = new SphericPoint { Latitude = position.Lat.Value, Longitude = position.Long.Value, Elevation = new Length { Unit = LengthUnit.Feet } };
            point.DistanceFromStart = distance;
            point.Fraction = total > 0 ? distance / total : 0;
        }

        private static NationalAirspace International() => new NationalAirspace { Name = "International", CountryName = "International" };

        private static SqlGeography Known(Dictionary<string, SqlGeography> known, string id)
        {
            if (id != null && known.TryGetValue(id, out var position))
                return position;
            throw Invalid("Unknown airport '" + id + "'.");
        }

        private static FaultException<InvalidRequestFault> Invalid(string message)
        {
            return new FaultException<InvalidRequestFault>(new InvalidRequestFault { ErrorMessage = message }, message);
        }

        private static double Number(string text) => double.Parse(text, CultureInfo.InvariantCulture);
    }
}
