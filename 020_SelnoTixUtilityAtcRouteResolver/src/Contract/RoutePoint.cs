/*
 * Defines the route point that flows through resolution and into results, together with the enums
 * that classify its origin and kind. RoutePoint is a mutable set of position, identity, airspace,
 * limit and per-leg speed, altitude and distance data. Its constructors can fill every field, copy
 * another point, or copy one and swap in a new source, speed, altitude and connection while
 * clearing leg-specific data. ToString gives a one-line summary.
 */
using System;

namespace SelnoTix.Utility.AtcRouteResolver.Contract
{
    public enum PointSource
    {
        Unknown = 0,
        Waypoint,
        WaypointEx,
        SIDPoint,
        STARPoint,
        Absolute,
        Airway,
        AirwayConnectorPoint,
        /// <summary>
        /// The explicit 8 equals the value that counting from Unknown would give anyway. If a
        /// member were inserted above it, two members would share the value 8. Members after
        /// Departure keep counting up from 9.
        /// </summary>
        Departure = 8,
        Destination,
        // the sources that NavLookup and the route resolver map to and from the domain's NavPointSource
        Area, Department, FIR, Flow, SID, Star, Database, User,
        ARINC_424, EUR_DABS, ICAO, NAV_CANADA, SYSTEM_ACCOUNT, ADMIN, AIXM_2_0, AIXM_4_5, AIXM_5_1,
        // and those that the oceanic track parser maps to ATCRoute's NavPointSource
        Standard_SAR, Custom_SAR, Local_SAR, Nav, Nav1, Nav2, PseudoNamed, Predefined, UserDefined,
    }

    public enum PointType { Unknown = 0, VOR, DME, VORDME, NDB, Waypoint, Terminal, UserDefined, Airport, Fix, Navaid, Runway, CUSTOMAIRPORT, RADAR_POSITION, FlightLevelChange, Position, Position_START, Position_STAR, Position_SID, SpeedChange }

    public class RoutePoint
    {
        public string Identifier { get; set; }

        public string Name { get; set; }

        public double Latitude { get; set; }

        public double Longitude { get; set; }

        public PointType Type { get; set; }

        public PointSource Source { get; set; }

        public string ATCSource { get; set; }

        public string FIR { get; set; }

        public string MagneticVariation { get; set; }

        public string Connection { get; set; }

        public int LowerLimit { get; set; }

        public int UpperLimit { get; set; }

        public string CruiseTable { get; set; }

        public string Altitude { get; set; }

        /// <summary>
        /// Reads and writes Altitude itself, so both names always show the same value.
        /// </summary>
        [Obsolete("Use 'Altitude' instead")]
        public string FL
        {
            get { return Altitude; }
            set { Altitude = value; }
        }

        public string Speed { get; set; }

        public string FlightRule { get; set; }

        public string StayInfo { get; set; }

        public double DistanceFromPreviousPoint { get; set; }

        public double AccumulatedDistance { get; set; }

        public bool IsBorderCrossing { get; set; }

        public string IcaoAreaCode { get; set; }

        /// <summary>
        /// Chains to the full constructor. Strings start empty rather than null, the limits span 0
        /// to 660, Altitude is the text "0", and type and source are Unknown.
        /// </summary>
        public RoutePoint()
            : this(0, 0, "", PointType.Unknown, PointSource.Unknown, "", "", "", "", 0, 660, "", "0", "", "", "", "", 0, 0, false, "")
        {
        }

        internal RoutePoint(double latitude, double longitude, string identifier, PointType type,
            PointSource source, string atcSource, string fir,
            string name, string magneticVariation, int lowerLimit, int upperLimit, string cruiseTable, string altitude, string speed, string connection,
            string flightRule, string stayInfo, double distanceFromPreviousPoint,
            double accumulatedDistance, bool isFirUirConnection, string icaoAreaCode)
        {
            this.Identifier = identifier;
            this.Name = name;
            this.Latitude = latitude;
            this.Longitude = longitude;
            this.Type = type;
            this.Source = source;
            this.ATCSource = atcSource;
            this.FIR = fir;
            this.MagneticVariation = magneticVariation;
            this.Connection = connection;
            this.LowerLimit = lowerLimit;
            this.UpperLimit = upperLimit;
            this.CruiseTable = cruiseTable;
            this.Altitude = altitude;
            this.Speed = speed;
            this.FlightRule = flightRule;
            this.StayInfo = stayInfo;
            this.DistanceFromPreviousPoint = distanceFromPreviousPoint;
            this.AccumulatedDistance = accumulatedDistance;
            // The isFirUirConnection argument is what sets IsBorderCrossing.
            this.IsBorderCrossing = isFirUirConnection;
            this.IcaoAreaCode = icaoAreaCode;
        }

        /// <summary>
        /// Copies every property one by one. All of them are value types or strings, so a later
        /// change to either point does not affect the other. A null point throws
        /// NullReferenceException on the first read.
        /// </summary>
        public RoutePoint(RoutePoint point)
        {
            this.Identifier = point.Identifier;
            this.Name = point.Name;
            this.Latitude = point.Latitude;
            this.Longitude = point.Longitude;
            this.Type = point.Type;
            this.Source = point.Source;
            this.ATCSource = point.ATCSource;
            this.FIR = point.FIR;
            this.MagneticVariation = point.MagneticVariation;
            this.Connection = point.Connection;
            this.LowerLimit = point.LowerLimit;
            this.UpperLimit = point.UpperLimit;
            this.CruiseTable = point.CruiseTable;
            this.Altitude = point.Altitude;
            this.Speed = point.Speed;
            this.FlightRule = point.FlightRule;
            this.StayInfo = point.StayInfo;
            this.DistanceFromPreviousPoint = point.DistanceFromPreviousPoint;
            this.AccumulatedDistance = point.AccumulatedDistance;
            this.IsBorderCrossing = point.IsBorderCrossing;
            this.IcaoAreaCode = point.IcaoAreaCode;
        }

        /// <summary>
        /// Same as the overload below, with an empty connection.
        /// </summary>
        public RoutePoint(RoutePoint point, PointSource npsource,
            string atcsource, string altitude, string speed)
            : this(point, npsource, atcsource, altitude, speed, "")
        { }

        /// <summary>
        /// Starts from a full copy, then keeps identity, position, type, FIR, limits and cruise
        /// table. It replaces source, ATC source, altitude, speed and connection, and clears flight
        /// rule, stay info and both distances to empty or zero.
        /// </summary>
        public RoutePoint(RoutePoint point, PointSource npsource,
            string atcsource, string altitude, string speed, string connection)
            : this(point)
        {
            this.Source = npsource;
            this.ATCSource = atcsource;
            this.Altitude = altitude;
            this.Speed = speed;
            this.FlightRule = "";
            this.StayInfo = "";
            this.DistanceFromPreviousPoint = 0;
            this.AccumulatedDistance = 0;
            this.Connection = connection;
        }

        /// <summary>
        /// Example: Connection "A1", Identifier "PT1", Speed "N0450", Altitude "F350", ATCSource
        /// "X", an empty CruiseTable and limits 0 and 660 give "A1 -&gt; PT1/N0450F350 (ATC=X,
        /// CT=), FL000-660". The 000 format pads each limit to three digits. Stay info and then
        /// flight rule follow, each after ", ", only when not empty.
        /// </summary>
        public override string ToString()
        {
            var stay = string.IsNullOrEmpty(StayInfo) ? string.Empty : ", " + StayInfo;
            var rule = string.IsNullOrEmpty(FlightRule) ? string.Empty : ", " + FlightRule;
            return string.Format("{0} -> {1}/{2}{3} (ATC={4}, CT={5}), FL{6:000}-{7:000}{8}{9}", Connection, Identifier, Speed, Altitude, ATCSource, CruiseTable, LowerLimit, UpperLimit, stay, rule);
        }
    }
}
