/*
 * Immutable record of one airway leg: its start and end route points, lower and upper limits and a
 * direction type. The constructor sets them all once, and read-only properties expose them.
 */
using SelnoTix.Domain.NavLookup.Entities;
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace NavLookup
{
    internal class AirwaySegment
    {
        public RoutePoint FromPoint { get; }
        public RoutePoint ToPoint { get; }
        public int LowerLimit { get; }
        /// <summary>
        /// Stored separately from LowerLimit; nothing here derives one from the other.
        /// </summary>
        public int LowerLimitReverse { get; }
        public int UpperLimit { get; }
        public DirectionType Direction { get; }

        public AirwaySegment(RoutePoint fromPoint, RoutePoint toPoint, int lowerLimit, int lowerLimitReverse, int upperLimit, DirectionType direction)
        {
            this.FromPoint = fromPoint;
            this.ToPoint = toPoint;
            this.LowerLimit = lowerLimit;
            this.LowerLimitReverse = lowerLimitReverse;
            this.UpperLimit = upperLimit;
            this.Direction = direction;
        }
    }
}
