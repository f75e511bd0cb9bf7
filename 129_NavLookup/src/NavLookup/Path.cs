/*
 * Route path that serves both the domain IPath and the resolver IPath by keeping two parallel
 * lists, with domain points in Points and resolver points behind the explicit interface property.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using NavLookup.Converter;
using NavLookup.Entities;

namespace NavLookup
{
    public class Path : IPath, SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.IPath
    {
        /// <summary>
        /// Resolver-side list, reached only through the explicit interface property. AddPoint and
        /// the Points setter keep it in step with m_Points.
        /// </summary>
        private List<RoutePoint> _points;
        List<RoutePoint> SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.IPath.Points => _points;
        private List<IATCRoutePoint> m_Points;

        public double Length { get; set; }
        public string RunwayIdentifier => "";
        public double RunwayLat => 0;
        public double RunwayLon => 0;

        /// <summary>
        /// Setting this replaces the resolver list's contents with converted copies; a null
        /// value leaves that list as it was.
        /// </summary>
        public List<IATCRoutePoint> Points
        {
            get => m_Points;
            set
            {
                m_Points = value;
                if (value != null)
                {
                    _points?.Clear();
                    foreach (var routePoint in value)
                    {
                        _points.Add(NavLookupConverter.ConvertATCRoutePoint(routePoint));
                    }
                }
            }
        }

        /// <summary>
        /// Points is assigned while _points is still null. The setter's null-conditional Clear and
        /// the empty list mean nothing is added, and _points is created afterwards.
        /// </summary>
        public Path()
        {
            Points = new List<IATCRoutePoint>();
            _points = new List<RoutePoint>();
            Length = 0;
        }

        public void AddPoint(RoutePoint atcRoutePoint)
        {
            _points.Add(atcRoutePoint);
            Points.Add(NavLookupConverter.ConvertATCRoutePoint(atcRoutePoint));
        }
    }
}
