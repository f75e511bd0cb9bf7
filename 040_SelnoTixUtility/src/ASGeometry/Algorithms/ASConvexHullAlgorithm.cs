/*
 * Builds the convex hull of a position set as an ASPolygon, using each position's 2D X and Y.
 * Compute clears the previous result and runs computeConvexHull, which drops consecutive
 * duplicates, sorts the points, splits them into two chains on either side of the line from the
 * first to the last sorted point, prunes each chain with eliminate and joins them into the
 * polygon. CDLL is the circular doubly linked list that holds the chains while points are pruned.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Algorithms
{
    public class ASConvexHullAlgorithm
    {
        /// <summary>
        /// the point set to run the algorithm for
        /// </summary>
        private ASPositionSet m_PointSet;
        /// <summary>
        /// the points which are part of the convex hull polygon
        /// </summary>
        private ASPolygon m_ConvexHullPolygon;

        #region constructors

        public ASConvexHullAlgorithm()
        {
        }
        #endregion

        #region public properties
        /// <summary>
        /// Null until a Compute succeeds; a Compute that fails after a point set was given leaves
        /// it null, while one called without a point set leaves the earlier value.
        /// </summary>
        public ASPolygon ConvexHullPolygon
        {
            get { return m_ConvexHullPolygon; }
        }

        public ASPositionSet PointSet
        {
            get { return m_PointSet; }
            set { m_PointSet = value; }
        }
        #endregion

        #region public methods
        #region public compute
        public virtual bool Compute()
        {
            if (m_PointSet == null)
                return false;

            m_ConvexHullPolygon = null;
            return computeConvexHull();
        }
        #endregion

        #region private helper methods
        #region compute Convex Hull Polygon
        /// <summary>
        /// Returns false for fewer than three points after duplicate removal and for hulls with
        /// fewer than three vertices, such as all points on one line.
        /// </summary>
        private bool computeConvexHull()
        {

            //array of all points of the point sets
            HullPoint[] pointArr = getHullPointSet();
            //count the number of hull points
            int i, n = pointArr.Count();
            // n is the array length, the number of points left after skipping adjacent duplicates.
            if (n < 3)
            {
                return false;
            }
            HullPoint minmin, maxmax;
            CDLL<HullPoint> maxchain, minchain;
            HullPoint[] tmpList;

            // lexicographic ordering , up to this point it is the same as gift wrapping
            Polysort.Quicksort(pointArr);


            minmin = pointArr[0];
            maxmax = pointArr[n - 1];
            maxchain = new CDLL<HullPoint>(minmin);
            minchain = new CDLL<HullPoint>(minmin);
            // Area2 is zero for minmin, maxmax and points on the line between them, so these join
            // neither chain; positive points are appended in sorted order, negative ones prepended
            // so that chain runs in reverse.
            for (i = 0; i < n; ++i)
            {
                double x = HullPoint.Area2(minmin, maxmax, pointArr[i]);
                if (x > 0)

                    maxchain = maxchain.Append(new CDLL<HullPoint>(pointArr[i]));
                else if (x < 0)
                    minchain = minchain.Prepend(new CDLL<HullPoint>(pointArr[i]));
            }


            if (maxmax == null)
                return false;

            // Both chains receive maxmax; afterwards minchain starts at maxmax and ends at minmin,
            // and maxchain, moved on by Next, starts at minmin and ends at maxmax.
            minchain = minchain.Prepend(new CDLL<HullPoint>(maxmax));
            maxchain = maxchain.Append(new CDLL<HullPoint>(maxmax)).Next;


            // A chain of one node has no triple to test.
            if (minchain.Size() > 1)
                eliminate(minchain);
            if (maxchain.Size() > 1)
                eliminate(maxchain);

            // Each end point sits in both chains; these deletions keep minmin only in maxchain and
            // maxmax only in minchain, so no vertex is copied twice.
            if (minchain.Prev != null && minchain.Prev.val.Equals(maxchain.val))
                minchain.Prev.Delete();
            if (maxchain.Prev != null && maxchain.Prev.val.Equals(minchain.val))
                maxchain.Prev.Delete();

            if (minchain.Size() + maxchain.Size() < 3)
            {
                // degenerate hull (e.g., a line)
                return false;
            }

            // Vertex order is minchain from maxmax back toward minmin, then maxchain from minmin
            // toward maxmax.
            tmpList = new HullPoint[minchain.Size() + maxchain.Size()];
            minchain.CopyInto(tmpList, 0);
            maxchain.CopyInto(tmpList, minchain.Size());

            return createConvexHullPolygon(tmpList);
        }

        private bool createConvexHullPolygon(HullPoint[] res)
        {
            var pl = new ASPolyline();
            foreach (var hullPoint in res)
            {
                pl.AddPoint(hullPoint);
            }

            m_ConvexHullPolygon = new ASPolygon(pl);

            return true;
        }

        /// <summary>
        /// Walks the circular chain testing each triple of consecutive nodes: a negative Area2
        /// keeps the middle node and moves on, otherwise the middle node is deleted and the walk
        /// steps back so the earlier turn is tested again. done is set once the walk reaches the
        /// node that preceded start, and the loop ends when it returns to start after that.
        /// </summary>
        private void eliminate(CDLL<HullPoint> start)
        {
            CDLL<HullPoint> cur, prev;
            bool done = false;
            cur = start; prev = start.Prev;
            while (cur != null && cur.Next != null && (cur.Next != (start) || !done))
            {
                if (cur.Next == (prev))
                {
                    done = true;
                }
                var area = HullPoint.Area2(cur.val, cur.Next.val, cur.Next.Next.val);
                if (area < 0)
                    cur = cur.Next;
                else
                {
                    cur.Next.Delete();
                    cur = cur.Prev;
                }
            }
        }
        #endregion

        #region point set helper methods
        /// <summary>
        /// Only duplicates that follow each other in the set's order are dropped, e.g. A, A, B, A
        /// becomes A, B, A; the array is then trimmed to the number kept.
        /// </summary>
        private HullPoint[] getHullPointSet()
        {
            var pts = new HullPoint[m_PointSet.Count];
            int i = 0;
            ASPosition last = null;
            //remove duplicate points
            foreach (var point in m_PointSet)
            {
                if (last == null || !last.Equals(point))
                    pts[i++] = new HullPoint(point.Pos2D.X, point.Pos2D.Y);
                last = point;
            }
            return pts.Take(i).ToArray();
        }
        #endregion
        #endregion

        #endregion
    }

    /// <summary>
    /// Node of a circular doubly linked list; a new node links to itself, and any node can serve as
    /// the start of the ring.
    /// </summary>
    class CDLL<T>
    {
        private CDLL<T> prev;
        private CDLL<T> next;
        public T val;

        // Constructor
        public CDLL(T val)
        {
            this.val = val; next = prev = this;
        }
        public CDLL<T> Prev { get { return prev; } }
        public CDLL<T> Next { get { return next; } }

        /// <summary>
        /// Unlinks the node from its neighbours and clears its own links, so Size on a deleted node
        /// counts only itself.
        /// </summary>
        public void Delete()
        {
            next.prev = prev;
            prev.next = next;
            next = prev = null;
        }
        /// <summary>
        /// Inserts elt before this node and returns elt, so repeated Prepend on the returned node
        /// builds the list backwards.
        /// </summary>
        public CDLL<T> Prepend(CDLL<T> elt)
        {
            elt.next = this;
            elt.prev = prev;
            if (prev != null) prev.next = elt;
            prev = elt;
            return elt;
        }
        /// <summary>
        /// Inserts elt after this node and returns it, so chaining Append on the result keeps
        /// insertion order.
        /// </summary>
        public CDLL<T> Append(CDLL<T> elt)
        {
            elt.prev = this;
            elt.next = next;
            if (next != null) next.prev = elt;
            next = elt;
            return elt;
        }

        /// <summary>
        /// Counts nodes by following next until it comes back to this node or meets a null link.
        /// </summary>
        public int Size()
        {
            int i = 0;
            CDLL<T> p = this;
            do
            {
                i++;
                p = p.next;
            } while (p != null && p != this);
            return i;
        }
        // Only for debugging. No need to call.
        public void PrintFwd()
        {
            CDLL<T> p = this;
            do
            {
                Console.WriteLine(p.val);
                p = p.next;
            } while (p != this);
            Console.WriteLine();
        }
        /// <summary>
        /// Copies values from this node around the whole ring into vals from index i; the array
        /// needs room for Size() values.
        /// </summary>
        public void CopyInto(T[] vals, int i)
        {
            CDLL<T> p = this;
            do
            {
                vals[i++] = p.val;
                p = p.next;
            } while (p != this);
        }
    }
}
