/*
 * Finds which sovereign territory contains a point and where a segment crosses territorial
 * borders, with an international territory as the fallback when no nation is found. The overrides
 * feed a generic border-intersection calculator. locateIntersections fetches the raw crossings.
 * buildIntersectionMap groups them by fraction along the segment, orders the areas at each
 * crossing, turns fractions into rounded cumulative distances and merges crossings that coincide.
 * identifyNextArea picks the area entered at a crossing.
 */
using SelnoTix.ASGeography.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Algorithms;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.ASGeography.Entity.Calculators
{
    public class ASTerritoryBorderIntersectionCalculator : ASBorderIntersectionCalculator<IEGeoArea>
    {
        private MGISTerritorialRepository   m_TerritoryData;
        private ESovereignNation            m_InternationalTerritory;
        /// <summary>
        /// Distances are rounded to six decimal places, e.g. 12.3456789 becomes 12.345679.
        /// </summary>
        private double                      s_Precision = 1e6;
        public ASTerritoryBorderIntersectionCalculator(MGISTerritorialRepository territoryData, ESovereignNation internationalTerritory) 
        {
            if (territoryData == null)
            {
                throw new ArgumentNullException("territoryData");
            }

            if (internationalTerritory == null)
            {
                throw new ArgumentNullException("internationalTerritory");
            }

            m_TerritoryData = territoryData;
            m_InternationalTerritory = internationalTerritory;
        }

        public ESovereignNation LocateTerritory(ISphericalCoordinate position)
        {
            // locateArea already falls back to the international territory, but the cast yields
            // null for any area that is not an ESovereignNation, so the fallback is repeated here.
            var territory = locateArea(new ASPoint(position)) as ESovereignNation;
            if (territory == null)
            {
                return m_TerritoryData.GetInternationalTerritory();
            }
            return territory;
        }

        protected override Dictionary<double, Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> buildIntersectionMap(List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> segmentIntersectionList, IEGeoArea prevArea, IEGeoArea currArea, double currDist, ASSegment segment)
        {
            // Keyed by the crossing's fraction along the segment (Item1). Each list holds every
            // crossing at that fraction, ordered so the area being left comes first.
            Dictionary<double, List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>> intersectionListMap = new Dictionary<double, List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>>();
            foreach (var intersection in segmentIntersectionList)
            {
                if (!intersectionListMap.ContainsKey(intersection.Item1))
                {
                    intersectionListMap.Add(intersection.Item1, new List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>());
                    intersectionListMap[intersection.Item1].Add(intersection);
                }
                else if (intersection.Item3.First() == prevArea)
                {
                    // A crossing whose first area is the one the route is leaving goes to the
                    // front of its group.
                    intersectionListMap[intersection.Item1].Insert(0, intersection);
                }
                else if (intersection.Item3.First() == currArea || intersectionListMap[intersection.Item1].Count < 2 || intersection.Item3.First().AreaName == "International")
                {
                    intersectionListMap[intersection.Item1].Add(intersection);
                }
                else
                {
                    // Other areas go at index 1, behind the front entry but ahead of anything
                    // already appended.
                    intersectionListMap[intersection.Item1].Insert(1, intersection);
                }
            }
            List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> newList = new List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>();
            foreach (var kvp in intersectionListMap)
            {
                // Flattens the group's areas in the order set above, so the combined list keeps
                // the leaving area first.
                List<IEGeoArea> areas = new List<IEGeoArea>();
                foreach (var t in kvp.Value)
                {
                    areas.AddRange(t.Item3);
                }

                // Converts the fraction into a distance along the whole route: currDist 100,
                // fraction 0.25 and segment length 40 give 110.
                double fDist = Math.Round((currDist + (kvp.Key * segment.Length)) * s_Precision) / s_Precision;
                // The group's position is taken from its first crossing.
                newList.Add(new Tuple<double, ASPosition, IEnumerable<IEGeoArea>>(fDist, kvp.Value.First().Item2, areas));
            }

            Dictionary<double, Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> mergedDict = new Dictionary<double, Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>();
            // Distinct fractions can round to the same distance. Processing in ascending order
            // lets such duplicates be folded into one entry through mergePositions and mergeAreas.
            foreach (var intersectionElement in newList.OrderBy(i => i.Item1))
            {
                if (!mergedDict.ContainsKey(intersectionElement.Item1))
                {
                    mergedDict.Add(intersectionElement.Item1, intersectionElement);
                }
                else
                {
                    var pos = mergePositions(intersectionElement.Item2, mergedDict[intersectionElement.Item1].Item2);
                    var areaList = mergeAreas(intersectionElement.Item3, mergedDict[intersectionElement.Item1].Item3);
                    mergedDict[intersectionElement.Item1] = new Tuple<double, ASPosition, IEnumerable<IEGeoArea>>(intersectionElement.Item1, pos, areaList);
                }
            }
            return mergedDict;
        }
        protected override IEGeoArea identifyNextArea(IEGeoArea previousIntermediateArea, IEnumerable<IEGeoArea> intersectingAreas)
        {
            HashSet<IEGeoArea> areaSet = new HashSet<IEGeoArea>(intersectingAreas);

            // When more than two distinct areas meet and one of them is international, a real
            // nation is preferred. For example, with previous A and areas [A, International, B]
            // the result is B, while [A, International] gives International.
            bool considerInternational = areaSet.Count > 2 && areaSet.Contains(m_InternationalTerritory);
            foreach (var area in intersectingAreas)
            {
                if (area != previousIntermediateArea)
                {
                    if (!considerInternational || area != m_InternationalTerritory)
                    {
                        return area;
                    }
                }
            }
            // Reached when every candidate equals the previous area, or is a skipped international
            // entry.
            return m_InternationalTerritory;
        }
        protected override IEGeoArea locateArea(ASPoint point)
        {
            ESovereignNation territory;
            // Points outside every known territory are assigned to the repository's international
            // territory.
            if (!m_TerritoryData.TryLocateTerritory(point.SpherePos2D, out territory))
            {
                return m_TerritoryData.GetInternationalTerritory();
            }
            return territory;
        }

        protected override List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> locateIntersections(ASSegment segment, double fTolerance)
        {
            List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> territoryList = null;

            // Returns an empty list instead of null when the repository finds no crossings.
            if (!m_TerritoryData.TryLocateBorderIntersections(segment, out territoryList, fTolerance))
            {
                return new List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>();
            }
            return territoryList;
        }
        
        public ESovereignNation InternationalTerritory
        {
            get { return m_InternationalTerritory; }
        }
    }
}
