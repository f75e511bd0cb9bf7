/*
 * Holds the route model produced by resolution, together with the SID/STAR selection passed into
 * it. A ResolvedATCRoute is an ordered list of ResolvedATCRoutePoint, each carrying position,
 * identity, connection and level data. The manager sums distances between consecutive points and
 * maps their FIR identifiers to airspaces. Points also compute their own great-circle distance in
 * nautical miles and can produce a partial copy.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;


namespace SelnoTix.Business.Logic.Aviation.Route.RouteEntities
{
    /// <summary>
    /// Optional SID and STAR selection. Null identifiers with None strategy are the defaults when
    /// callers omit this; an empty runway id (as the resolver's own default) means any runway.
    /// </summary>
    public sealed class SidStarInfo
    {
        public string SIDIdentifier { get; set; } = null;
        public string STARIdentifier { get; set; } = null;
        public string DepartureRunwayIdentifier { get; set; } = "";
        public string DestinationRunwayIdentifier { get; set; } = "";
        public SidStarStrategyType StarStrategy { get; set; } = SidStarStrategyType.None;
        public SidStarStrategyType SidStrategy { get; set; } = SidStarStrategyType.None;
    }

    /// <summary>
    /// DCT is the zero value, so it is the connection type of a newly created point until set.
    /// </summary>
    public enum ResolvedRouteConnectionType
    {
        DCT,
        Airway,
        SID,
        STAR,
        Approach,
        MissedApproach,
    }

    /// <summary>
    /// Default is the zero value, but SidStarInfo initialises both strategies to None rather than
    /// Default.
    /// </summary>
    public enum SidStarStrategyType
    {
        Default,
        Longest,
        Shortest,
        None,
        SelectClosestToDepartureOrArrival,
        // FlightPlanning's route views; the resolver takes them, as any strategy but these four, as Homebrew
        PreferFms,
        FirstAccessible,
        USE_SID_IDS,
        USE_STAR_IDS
    }


    /// <summary>
    /// One point of a resolved route; its Lat and Lon in degrees feed both GetDistanceNm and the
    /// manager's route distance sum.
    /// </summary>
    public class ResolvedATCRoutePoint
    {
        /// <summary>
        /// Lat
        /// </summary>
        public double Lat { get; set; }

        /// <summary>
        /// Lon
        /// </summary>
        public double Lon { get; set; }


        /// <summary>
        /// Identifier
        /// </summary>
        public string Identifier { get; set; }

        /// <summary>
        /// Type
        /// </summary>
        public NavPointType Type { get; set; }

        // what ATCRouteConverter copies from the resolver's route point
        public string Name { get; set; }
        public string ATCSource { get; set; }
        public string CruiseTable { get; set; }
        public int LowerLevel { get; set; }
        public int UpperLevel { get; set; }
        public string MagneticVariation { get; set; }
        public NavPointSource Source { get; set; }
        public string ConnectionFromPrevious { get; set; }
        /// <summary>
        /// ConnectionType and Connection are separate properties of the same enum type; Clone
        /// copies only Connection.
        /// </summary>
        public ResolvedRouteConnectionType ConnectionType { get; set; }
        public string FL { get; set; }
        public double CourseFromPrevious { get; set; }
        public double Distance_previous { get; set; }
        public double Distance_accumulated { get; set; }
        public VHFNavaidType VHFNavaidType { get; set; }
        public string IcaoAreaCode { get; set; }
        public bool IsBorderCrossing { get; set; }
        public string FlightRules { get; set; }
        public string StayInfo { get; set; }

        /// <summary>
        /// Connection to previous Route Point
        /// </summary>
        public ResolvedRouteConnectionType Connection { get; set; }

        /// <summary>
        /// Additional Properties
        /// </summary>
        public Dictionary<string, object> Properties { get; set; } = new Dictionary<string, object>();

        /// <summary>
        /// Lat/Long As in 1500N13000E
        /// </summary>
        public string LatLong { get; set; }


        /// <summary>
        /// FIR identifier of the point, matched against AirspaceIdentifier when the manager builds
        /// a route's FIR list.
        /// </summary>
        public string FIR { get; set; }

        /// <summary>
        /// Computes the great-circle distance from this point to another by the haversine formula,
        /// on a sphere of radius 3440 nautical miles.
        /// </summary>
        public double GetDistanceNm(ResolvedATCRoutePoint toRoutePoint)
        {
            // The static local function takes no captured state, so it works purely on the four
            // coordinates passed in.
            static double calculateDistanceInNm(double lat1, double lon1, double lat2, double lon2)
            {
                double radius = 3440.0;
                // Approximates pi divided by 180 for degree-to-radian conversion.
                double degtorad = 0.01745329;
                double dlong = (lon2 - lon1) * degtorad;
                double dlat = (lat2 - lat1) * degtorad;
                // Haversine term: squared sine of half the latitude difference plus the
                // cosine-weighted squared sine of half the longitude difference.
                double a = System.Math.Pow(System.Math.Sin(dlat / 2.0), 2.0) + System.Math.Cos(lat1 * degtorad) *
                           System.Math.Cos(lat2 * degtorad) * System.Math.Pow(System.Math.Sin(dlong / 2.0), 2.0);
                // Central angle from the haversine term. For points one degree of latitude apart
                // on the same meridian it is about 0.01745 radians, about 60 nautical miles.
                double c = 2 * System.Math.Atan2(System.Math.Sqrt(a), System.Math.Sqrt(1 - a));
                double d = radius * c;
                return d;
            }

            // A null target yields 0 rather than an exception.
            if (toRoutePoint == null) return 0;

            var lat1 = Lat;
            var lon1 = Lon;
            var lat2 = toRoutePoint.Lat;
            var lon2 = toRoutePoint.Lon;

            return calculateDistanceInNm(lat1, lon1, lat2, lon2);
        }

        /// <summary>
        /// Copies only Connection, Identifier, Lat, Lon, LatLong, FIR and Type. Other properties
        /// such as Name, FL, levels and distances keep their defaults in the copy.
        /// </summary>
        public ResolvedATCRoutePoint Clone()
        {
            var newResolvedATCRoutePoint = new ResolvedATCRoutePoint()
                {
                    Connection = Connection,
                    Identifier = Identifier,
                    Lat = Lat,
                    Lon = Lon,
                    LatLong =  LatLong,
                    FIR = FIR,
                    Type = Type
                };
            // The copy always gets its own dictionary, even when the source's Properties is null.
            // Entries are added key by key, so the dictionaries are separate but their values are
            // the same objects.
            newResolvedATCRoutePoint.Properties = new Dictionary<string, object>();
            if (Properties != null && Properties.Count > 0)
            {
                foreach (var property in Properties)
                {
                    newResolvedATCRoutePoint.Properties.Add(property.Key, property.Value);
                }
            }
            return newResolvedATCRoutePoint;
        }
    }

    /// <summary>
    /// An ordered route whose point order defines the legs summed by the manager and the order of
    /// the FIR list.
    /// </summary>
    public class ResolvedATCRoute
    {
        /// <summary>
        /// Initialised to an empty list, so a new route can be enumerated or appended to through
        /// Add immediately.
        /// </summary>
        public List<ResolvedATCRoutePoint> Route { get; set; } = new List<ResolvedATCRoutePoint>();

        public void Add(ResolvedATCRoutePoint routePoint)
        {
            Route.Add(routePoint);
        }
    }


    /// <summary>
    /// Implicit values run None 0, VOR 1, DME 2, VORDME 3, so TACAN's explicit 4 continues the
    /// sequence.
    /// </summary>
    public enum VHFNavaidType
    {
        None,
        VOR,
        DME,
        VORDME,
        TACAN = 4,
    }



    
}
