/*
 * Describes a navigation point on a route and gives a settable class that carries it. The fixed
 * data (position, identifier, FIR, name, variation, cruise table, type) stays read-only through
 * the interface. The route-specific data (source, ATC source, level, speed, connection and the two
 * distances) can be set. The class adds flight-rule and stay fields, and has constructors that
 * copy another point's fixed data while taking new route-specific values.
 */
using SelnoTix.Geography.Calculations;
using System;

namespace SelnoTix.Utility.ATCRoute
{
    /// <summary>
    /// Interface to identify a conventional navigational point
    /// </summary>
    public interface IATCRoutePoint
    {        
        string Identifier { get; }
        double Lat { get;}
        double Lon { get;}
        string FIR { get;}
        string Name { get; }
        string MagneticVariation {get;}
        string CruiseTable { get; }

        NavPointType Type { get; }
        NavPointSource Source { get; set; }
        string ATCSource { get; set; }
        string FL { get; set; }
        string Speed { get; set; }
        string Connection { get; set; }
        double Distance_previous { get; set; }
        double Distance_accumulated { get; set; }
    }

    /// <summary>
    /// Class to hold a conventional navigational point's data
    /// </summary>
    public class ATCRoutePoint : IATCRoutePoint
    {
        public double Lat { get; set; }
        public double Lon { get; set; }
        public string Identifier { get; set; }
        public NavPointType Type { get; set; }
        public NavPointSource Source { get; set; }
        public string ATCSource { get; set; }
        public string FIR { get; set; }
        public string Name { get; set; }
        public string MagneticVariation { get; set; }
        public string CruiseTable { get; set; }

        /// <summary>
        /// These backing fields keep the full precision; only the getters round.
        /// </summary>
        private double _Distance_previous;
        private double _Distance_accumulated;

        public string FL { get; set; }
        public string Speed { get; set; }

        public string Connection { get; set; }
        public string FlightRule { get; set; }
        public string StayInfo { get; set; }

        /// <summary>
        /// The getter rounds to four decimals: a stored value of 1.234567 reads back as 1.2346.
        /// Summing getter values can therefore drift from the sum of the stored values.
        /// </summary>
        public double Distance_previous { get { return Math.Round(_Distance_previous, 4); } set { _Distance_previous = value; } }
        public double Distance_accumulated { get { return Math.Round(_Distance_accumulated, 4); } set { _Distance_accumulated = value; } }


        /// <summary>
        /// Every string field starts empty except FL, which starts as "0". Type and Source start as
        /// Unknown, and the position and both distances start at 0.
        /// </summary>
        public ATCRoutePoint() { 
            Lat= 0;
            Lon = 0;
            Identifier = "";
            Type = NavPointType.Unknown;
            Source = NavPointSource.Unknown;
            ATCSource = "";
            FIR = "";
            Name = "";
            MagneticVariation = "";
            CruiseTable = "";
            FL = "0";
            Speed = "";
            FlightRule = "";
            StayInfo = "";
            _Distance_previous = 0;
            _Distance_accumulated = 0;
            Connection = "";
        }

        /// <summary>
        /// Copies the position, identity, type, FIR, name, variation and cruise table from point.
        /// Source, ATC source, level and speed come from the arguments instead, and the distances,
        /// connection, flight rule and stay text reset.
        /// </summary>
        public ATCRoutePoint(IATCRoutePoint point, NavPointSource npsource, string atcsource, string fl, string speed) { 
            this.Lat = point.Lat;
            this.Lon = point.Lon;
            this.Identifier = point.Identifier; ;
            this.Type = point.Type;
            this.Source =npsource;
            this.ATCSource = atcsource;
            this.FIR = point.FIR;
            this.Name = point.Name;
            this.MagneticVariation = point.MagneticVariation;
            this.CruiseTable = point.CruiseTable;
            this.FL = fl;
            this.Speed = speed;
            this.FlightRule = "";
            this.StayInfo = "";
            _Distance_previous = 0;
            _Distance_accumulated = 0;
            this.Connection = "";
        }

        /// <summary>
        /// Same as the five-argument constructor, except that the connection comes from the
        /// argument instead of starting empty.
        /// </summary>
        public ATCRoutePoint(IATCRoutePoint point, NavPointSource npsource, string atcsource, string fl, string speed, string connection)
        {
            this.Lat = point.Lat;
            this.Lon = point.Lon;
            this.Identifier = point.Identifier; ;
            this.Type = point.Type;
            this.Source = npsource;
            this.ATCSource = atcsource;
            this.FIR = point.FIR;
            this.Name = point.Name;
            this.MagneticVariation = point.MagneticVariation;
            this.CruiseTable = point.CruiseTable;
            this.FL = fl;
            this.Speed = speed;
            this.FlightRule = "";
            this.StayInfo = "";
            _Distance_previous = 0;
            _Distance_accumulated = 0;
            this.Connection = connection;
        }
     
    }
}
