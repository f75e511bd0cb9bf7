using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// One leg of an airway between two points, with its direction restriction and level band.
    /// Levels are texts as stored (feet, e.g. "24500", or "UNLTD"); building a segment adds it to
    /// its airway.
    /// </summary>
    public class EAirwaySegment
    {
        /// <summary>
        /// Direction restriction from the Direction column; several names stand for one value, as
        /// the callers write them.
        /// </summary>
        public enum DirectionType
        {
            Both = 0,
            Forward = 1,
            ForwardOnly = 1,
            Normal = 1,
            Backward = 2,
            ReverseOnly = 2,
            Reverse = 2,
            Forwards = 1,
            Backwards = 2
        }

        private static int idCounter;

        public EAirwaySegment(int id, IPoint from, IPoint to, short direction, int level, string maxFlightLevel, string minFlightLevel,
            string minFlightLevelReverse, short routeType, string descriptionCode, short order, string cruiseTable, EAirway airway)
        {
            Id = id;
            From = from;
            To = to;
            Direction = (DirectionType)direction;
            Level = level;
            MaxFlightLevel = maxFlightLevel;
            MinFlightLevel = minFlightLevel;
            MinFlightLevelReverse = minFlightLevelReverse;
            RouteType = routeType;
            DescriptionCode = descriptionCode;
            Order = order;
            CruiseTable = cruiseTable;
            Airway = airway;
            airway?.Segments.Add(this);
        }

        public EAirwaySegment(IPoint from, IPoint to, short direction, int level, string maxFlightLevel, string minFlightLevel,
            string minFlightLevelReverse, short routeType, string descriptionCode, short order, string cruiseTable, EAirway airway)
            : this(--idCounter, from, to, direction, level, maxFlightLevel, minFlightLevel, minFlightLevelReverse, routeType,
                descriptionCode, order, cruiseTable, airway)
        {
        }

        public int Id { get; private set; }
        public IPoint From { get; set; }
        public IPoint To { get; set; }
        public string FromIdentifier => From?.Identifier;
        public string ToIdentifier => To?.Identifier;
        public DirectionType Direction { get; set; }
        public int Level { get; set; }
        public string MaxFlightLevel { get; set; }
        public string MinFlightLevel { get; set; }
        public string MinFlightLevelReverse { get; set; }
        public short RouteType { get; set; }
        public string DescriptionCode { get; set; }
        public short Order { get; set; }
        public string CruiseTable { get; set; }
        public EAirway Airway { get; set; }

        /// <summary>True when the other segment joins the same two points, in either direction.</summary>
        public bool IsEqualToWithOrWithoutReversedTest(EAirwaySegment other)
        {
            if (other == null || From == null || To == null || other.From == null || other.To == null)
            {
                return false;
            }
            return (From.PointId == other.From.PointId && To.PointId == other.To.PointId)
                || (From.PointId == other.To.PointId && To.PointId == other.From.PointId);
        }

        public EAirwaySegment Clone()
        {
            // Shallow copy: shares the points and the airway, and is not added to the airway.
            return (EAirwaySegment)MemberwiseClone();
        }
    }
}
