/*
 * Holds SID and STAR data: a strategy choice, a chain of route points, and a settings record for
 * chosen procedure names, runways and strategies.
 */
using SelnoTix.Geography.Calculations;
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
    public enum SidStarStrategyType
    {
        Default,
        Longest,
        Shortest,
        None
    }

    public class SidStar
    {
        public LinkedList<ATCRoutePoint> Points { get; private set; }
        public SidStar()
        {
            this.Points = new LinkedList<ATCRoutePoint>();
        }
        public SidStar(IEnumerable<ATCRoutePoint> points)
        {
            // The LinkedList constructor copies the points in enumeration order; passing null
            // throws ArgumentNullException.
            this.Points = new LinkedList<ATCRoutePoint>(points);
        }
    }

    public class SidStarInfo
    {
        public string SID { get; set; }
        public string STAR { get; set; }

        public string DepRW { get; set; }
        public string DestRW { get; set; }


        public SidStarStrategyType SidStrategey { get; set; }
        public SidStarStrategyType StarStrategy { get; set; }

        /// <summary>
        /// Names and runways start as empty strings and both strategies start as None, so no
        /// property begins as null.
        /// </summary>
        public SidStarInfo()
        {
            this.SID = string.Empty;
            this.STAR = string.Empty;
            this.DepRW = string.Empty;
            this.DestRW = string.Empty;
            this.SidStrategey = SidStarStrategyType.None;
            this.StarStrategy = SidStarStrategyType.None;
        }

    }
}
