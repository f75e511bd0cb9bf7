/*
 * Mutable IPoint implementation with a default constructor and a copying constructor.
 */
using System;

namespace SelnoTix.Utility.GeoTools
{
    internal class Point : IPoint
    {
        public string Identifier { get; set; }

        public double Lat { get; set; }

        public double Lon { get; set; }

        public double DistanceAccumulated { get; set; }

        public string Meta { get; set; }

        public PointType Type { get; set; }

        public IAreaInfo FromArea { get; set; }

        public IAreaInfo ToArea { get; set; }

        /// <summary>
        /// Uses empty strings, zero coordinates and Routepoint, and gives both areas empty AreaInfo
        /// objects rather than null.
        /// </summary>
        public Point()
        {
            this.Identifier = "";
            this.Lat = 0;
            this.Lon = 0;
            this.DistanceAccumulated = 0;
            this.Meta = "";
            this.FromArea = new AreaInfo();
            this.ToArea = new AreaInfo();
            this.Type = PointType.Routepoint;
        }

        /// <summary>
        /// Copies p's values. FromArea and ToArea are rebuilt as new AreaInfo objects from Name and
        /// Code, so this point does not share p's area objects. A null area becomes an empty
        /// AreaInfo. p itself must not be null, since its members are read at once.
        /// </summary>
        public Point(IPoint p) {
            this.Identifier = p.Identifier;
            this.Lat = p.Lat;
            this.Lon = p.Lon;
            this.DistanceAccumulated = p.DistanceAccumulated;
            this.Meta = p.Meta;
            if (p.FromArea != null)
            {
                this.FromArea = new AreaInfo(p.FromArea.Name, p.FromArea.Code);
            }
            else
            {
                this.FromArea = new AreaInfo();
            }
            if (p.ToArea != null)
            {
                this.ToArea = new AreaInfo(p.ToArea.Name, p.ToArea.Code);
            }
            else
            {
                this.ToArea = new AreaInfo();
            }
            this.Type = p.Type;
        }
    }
}
