/*
 * Keeps intersection points ordered by great-circle distance from a fixed origin. Points that land
 * within a small tolerance of a stored point are merged into it. AddEntry and AddExit both feed
 * Add, which records the incoming point's ToArea in either the Enters or the Exits list, and
 * always in InAreas. InternPoint wraps a copied Point whose Type is forced to Intersectionpoint,
 * together with those area collections.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Geography.Calculations;
namespace SelnoTix.Utility.GeoTools
{
    internal class InternList
    {
        /// <summary>
        /// Add keeps this in ascending distance from the origin; it is public, so other code can
        /// read or change it directly.
        /// </summary>
        public List<InternPoint> points;

        private IPoint _origin;

        /// <summary>
        /// Merge tolerance, in the same units that Distance returns.
        /// </summary>
        const double delta = 0.00001;

        public InternList(IPoint origin)
        {
            points = new List<InternPoint>();
            _origin = origin;
        }

        /// <summary>
        /// Straigt up adds a InternPoin into the right position
        /// </summary>
        public void AddEntry(IPoint p)
        {
            this.Add(p, true);
        }

        public void AddExit(IPoint p)
        {
            this.Add(p, false);
        }

        /// <summary>
        /// Makes one pass over the list. At each stored point it first tests whether p coincides
        /// with it within delta, then whether p is nearer the origin, and the first match wins.
        /// Example: stored distances are 2 and 5 and p is at 3, not near either; i = 0 matches
        /// neither test, and at i = 1 the value 3 &lt; 5 inserts p at index 1. A merged point keeps
        /// its stored coordinates and distance.
        /// </summary>
        private void Add(IPoint p, bool isentry)
        {
            bool add = false;
            double NewDistance = Distance(p, _origin);
            for (int i = 0; i < points.Count(); i++)
            {
                if (Distance(p, points[i].point) < delta)
                {
                    if (isentry)
                    {
                        points[i].Enters.Add(new AreaInfo(p.ToArea));
                    }
                    else
                    {
                        points[i].Exits.Add(new AreaInfo(p.ToArea));
                    }
                    points[i].InAreas.Add(new AreaInfo(p.ToArea));
                    add = true;
                    break;
                }
                else if (NewDistance < points[i].distance)
                {
                    InternPoint newp = new InternPoint(p);
                    newp.distance = NewDistance;
                    if (isentry)
                    {
                        newp.Enters.Add(new AreaInfo(p.ToArea));
                    }
                    else {
                        newp.Exits.Add(new AreaInfo(p.ToArea));
                    }
                    newp.InAreas.Add(new AreaInfo(p.ToArea));
                    points.Insert(i, newp);
                    add = true;
                    break;
                }
            }

            // Reached when the list is empty or p lies beyond every stored point, so appending
            // keeps the order.
            if (!add)
            {
                InternPoint newp = new InternPoint(p);
                newp.distance = NewDistance;
                if (isentry)
                {
                    newp.Enters.Add(new AreaInfo(p.ToArea));
                }
                else
                {
                    newp.Exits.Add(new AreaInfo(p.ToArea));
                }
                newp.InAreas.Add(new AreaInfo(p.ToArea));
                points.Add(newp);
            }
        }

        /// <summary>
        /// Wraps both coordinates in Position values and passes a fixed radius to
        /// CalculateSpherical, so the result's units follow that radius.
        /// </summary>
        private double Distance(IPoint A, IPoint B)
        {
            Position pA = new Position { Latitude = A.Lat, Longitude = A.Lon };
            Position pB = new Position { Latitude = B.Lat, Longitude = B.Lon };

            return GreatCircleDistance.CalculateSpherical(pA, pB, 3440.0647948164146);
        }
    }

    internal class InternPoint
    {
        public Point point;
        public double distance;
        public List<AreaInfo> Enters;
        public List<AreaInfo> Exits;
        public HashSet<AreaInfo> InAreas;

        public InternPoint()
        {
            this.init(null);
        }

        public InternPoint(IPoint p)
        {
            this.init(p);
        }

        /// <summary>
        /// Shared by both constructors. A null p yields a default Point. Type is always overwritten
        /// to Intersectionpoint whatever the source had, and distance stays 0 until Add sets it.
        /// </summary>
        private void init(IPoint p)
        {
            if (p != null)
            {
                this.point = new Point(p);
            }
            else
            {
                this.point = new Point();
            }
            this.point.Type = PointType.Intersectionpoint;
            this.Enters = new List<AreaInfo>();
            this.Exits = new List<AreaInfo>();
            this.InAreas = new HashSet<AreaInfo>();
            this.distance = 0;
        }
    }
}
