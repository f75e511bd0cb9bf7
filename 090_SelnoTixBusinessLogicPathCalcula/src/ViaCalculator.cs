/*
 * Chooses the visiting order for up to four intermediate points that gives the shortest total
 * distance from the start data's ADEP, through every point, to its DEST. OrderViaListByAccumDist
 * builds every permutation of the list by chaining pairwise swaps, and each swap produces a fresh
 * copy. It passes these candidates to CalculateShortestDistList, which scores each one with
 * CalculateViaDistance. CalculateViaDistance sums the leg lengths through the CalculateDistance
 * overloads and GCDistanceTo. Each method catches any exception and rethrows a plain Exception
 * that carries the inner exception's text.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System.Linq;

namespace SelnoTix.BusinessLogic.PathCalculator
{
    public class ViaCalculator
    {
        /// <summary>
        /// Returns the caller's own list when it has zero or one element, or when its existing
        /// order scores shortest; otherwise it returns a new reordered list. Five or more elements,
        /// or a null list, end in the wrapped Exception below.
        /// </summary>
        public static List<IPoint> OrderViaListByAccumDist(clsAutorouteStartData autorouteStartData,
            List<IPoint> viaList)
        {
            try
            {
                //there are 0, 1, 2, 3 or 4 or more elements
                if (viaList.Count <= 1) //if there's zero or one elements, there's nothing to be reordered
                {
                    return viaList;
                }
                if (viaList.Count == 2)
                {
                    // For [a,b] the two candidates are ab and ba.
                    var collection = new List<List<IPoint>>() {viaList, SwapElementsInList(viaList, 0, 1)};
                    return CalculateShortestDistList(autorouteStartData, collection);
                }
                if (viaList.Count == 3)
                {
                    // The swaps on this line and the next three yield abc, acb, bac, bca, cba and
                    // cab. Swapping an already swapped candidate reaches the orders that a single
                    // swap of the original cannot.
                    var collection = new List<List<IPoint>>() {viaList, SwapElementsInList(viaList, 1, 2), SwapElementsInList(viaList,0,1)};
                    collection.Add(SwapElementsInList(collection[collection.Count - 1], 1, 2));
                    collection.Add(SwapElementsInList(viaList, 0, 2));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],1,2));
                    return CalculateShortestDistList(autorouteStartData, collection);
                }
                if (viaList.Count == 4)
                {
                    List<IPoint> preList = null;
                    var collection = new List<List<IPoint>>();
                
                    // Each of the four blocks puts a different element in the first slot: the
                    // original order, then index 0 swapped with 1, 2 and 3. Each block then lists
                    // the six orders of the remaining three, using the same pattern as the
                    // three-element case, for 24 candidates in all. The first block gives abcd,
                    // abdc, acbd, acdb, adcb and adbc.
                    preList = viaList;
                    collection.Add(preList);
                    collection.Add(SwapElementsInList(preList, 2,3));
                    collection.Add(SwapElementsInList(preList,1,2));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));
                    collection.Add(SwapElementsInList(preList,1,3));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));

                    preList = SwapElementsInList(viaList, 0, 1);
                    collection.Add(preList);
                    collection.Add(SwapElementsInList(preList, 2,3));
                    collection.Add(SwapElementsInList(preList,1,2));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));
                    collection.Add(SwapElementsInList(preList,1,3));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));

                    // Here preList is cbad, and this block yields cbad, cbda, cabd, cadb, cdab and
                    // cdba.
                    preList = SwapElementsInList(viaList, 0, 2);
                    collection.Add(preList);
                    collection.Add(SwapElementsInList(preList, 2,3));
                    collection.Add(SwapElementsInList(preList,1,2));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));
                    collection.Add(SwapElementsInList(preList,1,3));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));

                    preList = SwapElementsInList(viaList, 0, 3);
                    collection.Add(preList);
                    collection.Add(SwapElementsInList(preList, 2,3));
                    collection.Add(SwapElementsInList(preList,1,2));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));
                    collection.Add(SwapElementsInList(preList,1,3));
                    collection.Add(SwapElementsInList(collection[collection.Count-1],2,3));

                    return CalculateShortestDistList(autorouteStartData, collection);
                }
                else
                {
                    throw new NotImplementedException("The OrderViaListByAccumDist method has not been implemented for a ViaList consisting of 5 or more elements");
                }
            }
            catch (Exception exception)
            {
                // Callers receive a plain Exception whose message is the inner exception's full
                // ToString text, so they cannot catch the original exception type.
                throw new Exception(exception.ToString());
            }
        }


        /// <summary>
        /// receives several lists of IPoints and then calculate the travel distance along these points.
        /// The list with the shortest total distance will be returned.
        /// </summary>
        /// <param name="autorouteStartData">provides the adep and dest positions</param>
        /// <param name="listCollection">a list containing multiple lists of IPoints</param>
        /// <returns>the list with the shortest total flown distance</returns>
        private static List<IPoint> CalculateShortestDistList(clsAutorouteStartData autorouteStartData, List<List<IPoint>> listCollection)
        {
            List<IPoint> result = new List<IPoint>();
            // A value of -1 means that no candidate has been scored yet.
            double shortestDistance = -1;
            try
            {

                foreach (List<IPoint> points in listCollection)
                {
                    var thisDistance = CalculateViaDistance(autorouteStartData, points);
                    // The first test holds only while shortestDistance is still exactly -1, so the
                    // first candidate is always taken. After that, the strict less-than keeps the
                    // earlier candidate on ties. With distances 120, 95 and 95, the second list
                    // wins, and the original order wins any tie because it comes first.
                    if (Math.Abs(shortestDistance - -1) < double.Epsilon || (thisDistance < shortestDistance))
                    {
                        result = points;
                        shortestDistance = thisDistance;
                    }
                }
            }
            catch (Exception exception)
            {
                throw new Exception(exception.ToString());
            }

            // An empty collection returns the new empty list created above.
            return result;
        }


        /// Swaps two elements in a list
        private static List<IPoint> SwapElementsInList(List<IPoint> swapList, int swapIndex, int withIndex)
        {
            // Copying first leaves the caller's list unchanged. Both assignments read from
            // swapList, so the second one does not see the first's write. Equal indexes give an
            // identical copy, and an index out of range throws ArgumentOutOfRangeException.
            var newList = new List<IPoint>(swapList)
            {
                [swapIndex] = swapList[withIndex],
                [withIndex] = swapList[swapIndex]
            };
            return newList;
        }


        /**
       *
       * Calculates the total travel distance from the ADEP, via the calculated via points and finally to the DEST
       *
       * @param viaList               a list of points referring to a MandatoryPoint or a ViaPoint.
       * @return                      the total travel distance in [NM]
       */
        private static double CalculateViaDistance(clsAutorouteStartDataBaseClass autorouteStartData, List<IPoint> viaList)
        {
            double viaDistance = 0;
            try
            {
                var lastPosition = autorouteStartData.ADEP.Position; // the starting point for the travel distance is the ADEP

                // For points P1..Pn the total is ADEP→P1 + P1→P2 + … + Pn→DEST. An empty list
                // reduces to the single leg ADEP→DEST.
                for (int i = 0; i <= viaList.Count - 1; i++)
                {
                    viaDistance += CalculateDistance(lastPosition, viaList[i].Position);
                    // Building a clsPosition from this via's latitude and longitude makes the next
                    // leg, or the final leg to DEST, start at this via.
                    lastPosition = new clsPosition(viaList[i].Position.Latitude, viaList[i].Position.Longitude);
                }

                viaDistance += CalculateDistance(lastPosition, autorouteStartData.DEST.Position); // from the last Via to the DEST
            }
            catch (Exception exception)
            {
                throw new Exception(exception.ToString());
            }
            return viaDistance;
        }

        /// <summary>
        /// Converts the ISphericalCoordinate side into a clsPosition so that GCDistanceTo can take
        /// it as its argument.
        /// </summary>
        private static double CalculateDistance(clsPosition fromPosition, ISphericalCoordinate toPosition)
        {
            return fromPosition.GCDistanceTo(new clsPosition(toPosition.Latitude, toPosition.Longitude));
        }


        /// <summary>
        /// Here the starting side is the ISphericalCoordinate, so it is converted first because
        /// GCDistanceTo is called on a clsPosition.
        /// </summary>
        private static double CalculateDistance(ISphericalCoordinate fromPosition, clsPosition toPosition)
        {
            var positionEx = new clsPosition(fromPosition.Latitude, fromPosition.Longitude);
            return positionEx.GCDistanceTo(toPosition);
        }


        /// <summary>
        /// When both sides are already clsPosition, overload resolution picks this version and no
        /// conversion is needed.
        /// </summary>
        private static double CalculateDistance(clsPosition fromPosition, clsPosition toPosition)
        {
            return fromPosition.GCDistanceTo(toPosition);
        }
    }
}
