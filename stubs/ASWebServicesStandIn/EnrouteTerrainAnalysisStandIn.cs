// Stand-in back-end (see Program.cs): the GarneRix en-route terrain analysis service. No terrain
// model is to be had here, so the analysis is the escape-airport coverage of the route: each route
// point is matched with its nearest applicable escape airport (great-circle distance), and the
// flight passes when every point lies within the request's maximum distance for its calculation
// type; then its maximum take-off weight stands.
using System;
using System.Linq;
using System.ServiceModel;
using System.Text;
using SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class EnrouteTerrainAnalysisStandIn : IEnrouteTerrainAnalysisService
    {
        private const double EarthRadiusNM = 3440.065;
        private readonly DataFiles m_Data;

        public EnrouteTerrainAnalysisStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public TerrainAnalysisResponse CalculateEnrouteTerrainAnalysis(CalculateEnrouteTerrainAnalysisRequest request)
        {
            var points = request.FlightInformation?.PathwayData?.DestinationData;
            if (points == null || points.Length == 0)
                throw new FaultException<ValidationFault>(new ValidationFault { Message = "The flight has no route points." }, "Validation failed");
            var parms = request.OverrideParameters ?? new CalcParms();
            var airports = (request.EscapeAirports ?? new EscapeAndDriftdownAirport[0]).Where(a => Applies(a.Applicability, parms.Type)).ToList();
            if (airports.Count == 0)
                throw new FaultException<ValidationFault>(new ValidationFault { Message = "No escape airport applies to a " + parms.Type + " calculation." }, "Validation failed");

            int limit = Limit(parms);
            var spec = request.FlightInformation.Specification;
            m_Data.Record("eta-requests", spec?.Gufi, spec?.Account?.AccountICAO, parms.Type, limit, points.Length, airports.Count);

            var pilot = new StringBuilder("EN-ROUTE TERRAIN ANALYSIS " + parms.Type + " (max " + (limit > 0 ? limit + " NM" : "no limit") + ")\n");
            var uncovered = points.Where(p =>
            {
                var nearest = airports.Select(a => new { a.Airport.ICAOCode, Distance = Distance(p.WaypointData, a.Airport.ReferencePosition) }).OrderBy(a => a.Distance).First();
                pilot.AppendFormat("{0,-8} {1,-5} {2,7:0} NM\n", p.WaypointData.WaypointName ?? p.WaypointData.WaypointId, nearest.ICAOCode, nearest.Distance);
                return limit > 0 && nearest.Distance > limit;
            }).Select(p => p.WaypointData.WaypointName ?? p.WaypointData.WaypointId).ToList();

            var profile = request.DecompressionProfile;
            string planning = profile == null ? string.Empty
                : "DECOMPRESSION: PAX O2 " + profile.PaxOxygenSystemTotalMinutes + " MIN" + string.Concat((profile.Steps ?? new Step[0]).Select(s => ", " + s.Altitude + " FT FOR " + s.Minutes + " MIN")) + "\n";

            var response = new TerrainAnalysisResponse { PilotReport = pilot.ToString(), PlanningReport = planning };
            if (uncovered.Count > 0)
                response.Error = "Route points beyond " + limit + " NM of an escape airport: " + string.Join(", ", uncovered);
            else
            {
                response.Message = "Every route point is within reach of an escape airport.";
                response.MaxTakeOffWeight = request.FlightInformation.AircraftWeights?.MaxTakeOffWeight;
            }
            return response;
        }

        private static bool Applies(Applicability applicability, ParmType type)
        {
            return applicability == Applicability.Both
                || (applicability == Applicability.OxygenEscape && type == ParmType.Depress)
                || (applicability == Applicability.Driftdown && type == ParmType.EngineInop);
        }

        /// <summary>
        /// The distance limit of the calculation type; combined and split take the smaller of the
        /// two given limits, 0 is no limit.
        /// </summary>
        private static int Limit(CalcParms parms)
        {
            switch (parms.Type)
            {
                case ParmType.Depress: return parms.MaxAltDistDepress;
                case ParmType.EngineInop: return parms.MaxAltDistEngineInop;
                default:
                    var given = new[] { parms.MaxAltDistDepress, parms.MaxAltDistEngineInop }.Where(d => d > 0).ToList();
                    return given.Count > 0 ? given.Min() : 0;
            }
        }

        private static double Distance(WaypointData point, SphericPoint airport)
        {
            double lat1 = Rad(point.Latitude), lat2 = Rad(airport.Latitude), dLon = Rad(airport.Longitude - point.Longitude);
            double a = Math.Pow(Math.Sin((lat2 - lat1) / 2), 2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 2 * EarthRadiusNM * Math.Asin(Math.Min(1, Math.Sqrt(a)));
        }

        private static double Rad(double degrees) => degrees * Math.PI / 180;
    }
}
