// Stand-in back-end (see Program.cs): the route generation, CFMU route and routes-fetcher REST
// services. Routes for a city pair are those stored in data/cityroutes.txt and
// data/records/cityroutes.txt (departure;destination;ATC route;distance NM); route generation adds
// the route through the request's via points (a direct route when there are none), its great-circle
// distance taken from the positions the request gives, and stores each route it gives for the pair.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference;
using RoutesFetcher = SelnoTix.RoutesFetcher.Client;

namespace ASWebServicesStandIn
{
    internal static class CityRoutes
    {
        public const double EarthRadiusNM = 3440.065;

        /// <summary>The stored routes of the pair, as (ATC route, distance) in the order they were stored.</summary>
        public static List<Tuple<string, double>> Of(DataFiles data, string departure, string destination)
        {
            return data.Rows("cityroutes").Concat(data.Records("cityroutes"))
                       .Where(r => r.Length >= 4 && Same(r[0], departure) && Same(r[1], destination))
                       .Select(r => Tuple.Create(r[2], double.Parse(r[3], CultureInfo.InvariantCulture)))
                       .GroupBy(r => r.Item1).Select(g => g.First()).ToList();
        }

        public static void Store(DataFiles data, string departure, string destination, string atcRoute, double distance)
        {
            if (!Of(data, departure, destination).Any(r => r.Item1 == atcRoute))
                data.Record("cityroutes", departure.ToUpperInvariant(), destination.ToUpperInvariant(), atcRoute, distance.ToString("0.0", CultureInfo.InvariantCulture));
        }

        public static double Distance(double lat1, double lon1, double lat2, double lon2)
        {
            double rad = Math.PI / 180;
            double a = Math.Pow(Math.Sin((lat2 - lat1) * rad / 2), 2) + Math.Cos(lat1 * rad) * Math.Cos(lat2 * rad) * Math.Pow(Math.Sin((lon2 - lon1) * rad / 2), 2);
            return 2 * EarthRadiusNM * Math.Asin(Math.Min(1, Math.Sqrt(a)));
        }

        private static bool Same(string a, string b) => string.Equals(a?.Trim(), b?.Trim(), StringComparison.OrdinalIgnoreCase);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class GenerateRouteStandIn : IGenerateRouteService
    {
        private readonly DataFiles m_Data;

        public GenerateRouteStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// The stored routes of the city pair that pass none of the avoid points, then the route
        /// through the via points, at most NumberOfRoutes (all when 0). Each ATC route starts with
        /// the speed/level group of the request's cruise speed and maximum level when both are given.
        /// </summary>
        public Response GetRoutes(Request request)
        {
            var dep = request?.DepartureAirport;
            var dest = request?.DestinationAirport;
            if (string.IsNullOrWhiteSpace(dep?.Icao) || string.IsNullOrWhiteSpace(dest?.Icao))
                return new Response { Routes = new Route[0], ErrorMessage = "The departure and the destination airport must be given." };

            var avoid = new HashSet<string>((request.PointConfiguration?.AvoidPoints ?? new Point[0]).Select(p => p.Icao?.ToUpperInvariant()).Where(p => p != null));
            var via = (request.PointConfiguration?.ViaPoints ?? new Point[0]).Where(p => p != null).ToList();
            string prefix = SpeedAndLevel(request.FlightSpecification);
            var routes = new List<Route>();

            foreach (var stored in CityRoutes.Of(m_Data, dep.Icao, dest.Icao))
            {
                string[] points = stored.Item1.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (points.Any(p => avoid.Contains(p.ToUpperInvariant())) || via.Any(v => !points.Contains(v.Icao, StringComparer.OrdinalIgnoreCase)))
                    continue;
                routes.Add(NewRoute(prefix + stored.Item1, stored.Item2, "Stored route of the city pair " + dep.Icao + "-" + dest.Icao + ".", null));
            }

            var legs = new List<Point> { new Point { Icao = dep.Icao, Latitude = dep.Latitude, Longitude = dep.Longitude } };
            legs.AddRange(via);
            legs.Add(new Point { Icao = dest.Icao, Latitude = dest.Latitude, Longitude = dest.Longitude });
            if (legs.Any(p => avoid.Contains(p.Icao?.ToUpperInvariant())))
                return Answer(request, routes, "The route through the via points passes an avoid point.");
            if (legs.Any(p => p.Latitude == 0 && p.Longitude == 0))
                return Answer(request, routes, "No position was given for " + string.Join(", ", legs.Where(p => p.Latitude == 0 && p.Longitude == 0).Select(p => p.Icao)) + ".");

            double distance = 0;
            for (int i = 1; i < legs.Count; i++)
                distance += CityRoutes.Distance(legs[i - 1].Latitude, legs[i - 1].Longitude, legs[i].Latitude, legs[i].Longitude);
            string atcRoute = string.Join(" ", new[] { "DCT" }.Concat(via.SelectMany(v => new[] { v.Icao.ToUpperInvariant(), "DCT" })));
            if (!routes.Any(r => r.ATCRoute == prefix + atcRoute))
            {
                routes.Add(NewRoute(prefix + atcRoute, distance, "Great-circle distance " + distance.ToString("0", CultureInfo.InvariantCulture) + " NM.",
                                    "Direct route: no airways, check it against the route availability of the FIRs passed."));
                CityRoutes.Store(m_Data, dep.Icao, dest.Icao, atcRoute, distance);
            }
            return Answer(request, routes, null);
        }

        private Response Answer(Request request, List<Route> routes, string error)
        {
            if (request.NumberOfRoutes > 0)
                routes = routes.Take(request.NumberOfRoutes).ToList();
            m_Data.Record("generateroute-requests", request.Credentials?.CustomerName, request.DepartureAirport.Icao, request.DestinationAirport.Icao, routes.Count);
            return new Response { Routes = routes.ToArray(), ErrorMessage = routes.Count == 0 ? error ?? "No route found." : null };
        }

        private static string SpeedAndLevel(FlightSpecification spec)
        {
            int level = spec?.FlightLevelConfiguration?.MaxCruiseFlightLevel ?? 0;
            return spec != null && spec.CruiseSpeed > 0 && level > 0 ? string.Format(CultureInfo.InvariantCulture, "N{0:0000}F{1:000} ", spec.CruiseSpeed, level) : string.Empty;
        }

        private static Route NewRoute(string atcRoute, double distance, string info, string warning)
        {
            return new Route
            {
                ATCRoute = atcRoute,
                AirDistance = Math.Round(distance, 1),
                Remarks = new Remarks
                {
                    Errors = new Remark[0],
                    Warnings = warning == null ? new Remark[0] : new[] { new Remark { Description = warning } },
                    Info = new[] { new Remark { Description = info } }
                }
            };
        }
    }

    /// <summary>
    /// The CFMU route service: the stored routes of the city pair, each headed by the speed/level
    /// group of the request, at most MaxNumberOfRoutes (all when 0).
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class CFMURouteStandIn : SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.ICFMURouteService
    {
        private readonly DataFiles m_Data;

        public CFMURouteStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURouteResponse GetCFMURoutes(SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURouteRequest request)
        {
            if (string.IsNullOrWhiteSpace(request?.DepartureIcao) || string.IsNullOrWhiteSpace(request.DestinationIcao) || request.FlightLevel <= 0)
                return new SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURouteResponse { Routes = new SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURoute[0], ErrorMessage = "Departure, destination and flight level must be given." };
            string prefix = string.Format(CultureInfo.InvariantCulture, "N{0:0000}F{1:000} ", request.CruiseSpeedInKnots, request.FlightLevel);
            var routes = CityRoutes.Of(m_Data, request.DepartureIcao, request.DestinationIcao)
                                   .Take(request.MaxNumberOfRoutes > 0 ? request.MaxNumberOfRoutes : int.MaxValue)
                                   .Select(r => new SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURoute { ATCRoute = prefix + r.Item1, Distance = r.Item2 }).ToArray();
            m_Data.Record("cfmuroute-requests", request.CustomerName, request.DepartureIcao, request.DestinationIcao, request.FlightLevel, routes.Length);
            return new SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.CFMURouteResponse { Routes = routes, ErrorMessage = routes.Length == 0 ? "No route is known for " + request.DepartureIcao + "-" + request.DestinationIcao + "." : null };
        }
    }

    /// <summary>
    /// The routes-fetcher REST service: POST .../api/routes with a JSON RoutesRequest answers a JSON
    /// RoutesResponse of the stored routes of its city pair (404 with a message when there are none).
    /// </summary>
    public class RoutesFetcherStandIn : HttpStandIn
    {
        private readonly DataFiles m_Data;

        public RoutesFetcherStandIn(DataFiles data, string prefix)
            : base(prefix)
        {
            m_Data = data;
        }

        protected override void Answer(HttpListenerContext context)
        {
            int status = 200;
            object answer;
            try
            {
                if (context.Request.HttpMethod != "POST" || !context.Request.Url.AbsolutePath.TrimEnd('/').EndsWith("/api/routes"))
                    throw new FileNotFoundException("Only POST .../api/routes is served.");
                RoutesFetcher.RoutesRequest request;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    request = JsonConvert.DeserializeObject<RoutesFetcher.RoutesRequest>(reader.ReadToEnd());
                string dep = request?.DepartureAirport?.Icao, dest = request?.DestinationAirport?.Icao;
                if (string.IsNullOrWhiteSpace(dep) || string.IsNullOrWhiteSpace(dest))
                    throw new ArgumentException("The departure and the destination airport must be given.");
                var routes = CityRoutes.Of(m_Data, dep, dest);
                m_Data.Record("routesfetcher-requests", dep, dest, request.Aircraft?.Registration, routes.Count);
                if (routes.Count == 0)
                    throw new FileNotFoundException("No routes are stored for " + dep + "-" + dest + ".");
                answer = new RoutesFetcher.RoutesResponse
                {
                    Routes = routes.Select(r => new RoutesFetcher.RoutesFetcherRoute { DepartureAirport = dep.ToUpperInvariant(), DestinationAirport = dest.ToUpperInvariant(), AtcRoute = r.Item1, DistanceInNauticalMiles = r.Item2 }).ToArray()
                };
            }
            catch (Exception e) when (e is FileNotFoundException || e is ArgumentException || e is JsonException)
            {
                status = e is FileNotFoundException ? 404 : 400;
                answer = new { message = e.Message };
            }
            byte[] body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(answer));
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json";
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
