/*
 * Plain settable domain route point in which every member stores what it is given, except the two
 * distances. These are kept unrounded and rounded to four decimal places on each read.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.NavLookup
{
    public class AtcRoutePoint : IATCRoutePoint
    {
        private double _Distance_previous;
        private double _Distance_accumulated;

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
        public string FL { get; set; }
        public string Speed { get; set; }
        public string Connection { get; set; }
        /// <summary>
        /// Uses Math.Round with the default midpoint rule, so a stored 12.3456789 reads as 12.3457
        /// while the field keeps the full value.
        /// </summary>
        public double Distance_previous { get => Math.Round(_Distance_previous, 4); set => _Distance_previous = value; }
        public double Distance_accumulated { get => Math.Round(_Distance_accumulated, 4); set => _Distance_accumulated = value; }

    }
}
