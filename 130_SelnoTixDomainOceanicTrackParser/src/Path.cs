/*
 * Route path that keeps two point lists, the public Points and the one behind the explicit
 * IPath.Points, which AddPoint keeps in step.
 */
using System.Collections.Generic;
using SelnoTix.Utility.ATCRoute;

namespace SelnoTix.Domain.OceanicTrackParser
{
    
    public class Path : IPath
    {
        List<IATCRoutePoint> IPath.Points
        {
            get { return _points; } 
        }
        private List<IATCRoutePoint> _points;
        public double Length { get; set; }
        public List<IATCRoutePoint> Points
        {
            get { return m_Points; }
            set
            {
                // Assigning copies the given items into new lists, so later changes to the passed
                // list are not seen; null leaves Points null.
                m_Points = value == null ? null : new List<IATCRoutePoint>();
                if (_points != null) _points.Clear();
                if (value != null)
                {
                    foreach (var t in value)
                    {
                        AddPoint(t);
                    }
                }
            }
        }
        private List<IATCRoutePoint> m_Points;
        

        public Path()
        {
            // Runs while _points is still null, which the guarded Clear allows because the empty
            // list adds nothing; _points is created right after.
            Points = new List<IATCRoutePoint>();
            this._points = new List<IATCRoutePoint>();
            Length = 0;
        }

        public void AddPoint(IATCRoutePoint atcRoutePoint)
        {
            _points.Add(atcRoutePoint);
            Points.Add(atcRoutePoint);
        }

    }
}
