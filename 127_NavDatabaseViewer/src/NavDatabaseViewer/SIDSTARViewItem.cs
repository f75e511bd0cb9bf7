/*
 * Presents one SID or STAR for display. It also builds, once and on demand, a row per runway and
 * complete path with a name, a distance and an extra distance. Paths come from SIDSTARUIWrapper
 * without missed approach. Each path's distance is the sum of great-circle legs between its
 * points, plus legs to the enroute point and the runway where those differ from the path ends. The
 * extra distance comes from the provider passed to the constructor.
 */
using SelnoTix.NavigationDatabase.Entity;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavDatabaseViewer
{
    public class SIDSTARViewItem
    {
        private readonly AdditionalProcedureDistanceDataProvider _additionalProcedureDistanceDataProvider;

        public SIDSTARViewItem(ESIDSTAR sidStar, AdditionalProcedureDistanceDataProvider additionalProcedureDistanceDataProvider)
        {
            _additionalProcedureDistanceDataProvider = additionalProcedureDistanceDataProvider;
            SidStar = sidStar;
        }

        #region Public Properties

        internal ESIDSTAR SidStar { get; }
        public string AirportIdentifier { get { return SidStar?.Airport?.Identifier; } }
        public ESIDSTAR.SIDOrSTAR SimpleType { get { return SidStar.SimpleType; } }
        public string Identifier { get { return SidStar?.Identifier; } }
        public ESIDSTAR.SIDSTARType Type { get { return SidStar.Type; } }
        public string JetProp { get { return SidStar?.JetProp.ToString(); } }
        private ObservableCollection<SidStarDistanceViewItem> m_SIDSTARDistances;
        public ObservableCollection<SidStarDistanceViewItem> SIDSTARDistances
        {
            get
            {
                if (m_SIDSTARDistances == null)
                {
                    // Built on first read and cached, so later changes to the procedure's runway
                    // connections are not reflected.
                    m_SIDSTARDistances = new ObservableCollection<SidStarDistanceViewItem>(GetSidStarDistances());
                }
                return m_SIDSTARDistances;
            }
        }

        public List<IRunway> RunwayConnections
        {
            get { return SidStar.RunwayConnections; }
        }
        #endregion

        private List<SidStarDistanceViewItem> GetSidStarDistances()
        {
            var sidStarDistances = new List<SidStarDistanceViewItem>();

            // A procedure with no airport yields no rows.
            if (SidStar.Airport == null)
            {
                return sidStarDistances;
            }

            var runways = SidStar.RunwayConnections;
            foreach (var runway in runways)
            {
                // Null entries in the runway connections are skipped.
                if (runway == null)
                {
                    continue;
                }

                // false keeps missed-approach legs out of the rows; the public Distance method
                // below lets callers choose.
                var uiWrappersForRunway = SIDSTARUIWrapper.GetSidStarUIWrapperList(SidStar, runway, false);
                foreach (var wrapper in uiWrappersForRunway)
                {
                    if (wrapper == null)
                    {
                        continue;
                    }

                    // Named firstPoint but it is the enroute end: the last point for a SID, the
                    // first for a STAR. This matches what the wrapper chose, and its path always
                    // has at least one point.
                    ESIDSTARPoint firstPoint = (SidStar.SimpleType == ESIDSTAR.SIDOrSTAR.SID ? wrapper.Path?.Points?.Last() : wrapper.Path?.Points?.First());
                    // Whatever the procedure type, the provider receives the path's final point.
                    ESIDSTARPoint lastPoint = wrapper.Path?.Points?.Last();

                    sidStarDistances.Add(new SidStarDistanceViewItem()
                    {
                        Identifier = GetWrapperIdentifier(SidStar, runway, firstPoint.Identifier),
                        Distance = CalculateDistance(wrapper, SidStar, firstPoint, runway),
                        AdditionalDistance = _additionalProcedureDistanceDataProvider.GetAdditionalDistance(SidStar.Airport, SidStar, runway, lastPoint)
                    });
                }
            }

            return sidStarDistances;
        }

        /// <summary>
        /// Sums great-circle legs between consecutive path points; for points A, B, C that is A to
        /// B plus B to C. It then adds a leg from the enroute-side end to enroutePoint, and from
        /// the runway-side end to the runway, each only when their identifiers differ. As called
        /// from GetSidStarDistances, enroutePoint already is the enroute-side end, so only the
        /// runway leg can add to the sum.
        /// </summary>
        private double CalculateDistance(SIDSTARUIWrapper wrapper, ESIDSTAR sidStar, ESIDSTARPoint enroutePoint, IRunway runwayConnection)
        {
            double distance = 0;

            // A missing path or point list gives 0.
            if (wrapper == null || wrapper.Path == null || wrapper.Path.Points == null)
            {
                return distance;
            }

            ESIDSTARPoint point1 = null;
            foreach (var point2 in wrapper.Path.Points)
            {
                if (point1 != null)
                {
                    distance += CalculateDistance(point1.Position, point2.Position);
                }

                point1 = point2;
            }

            if (enroutePoint != null)
            {
                if (sidStar.SimpleType == ESIDSTAR.SIDOrSTAR.SID && wrapper.Path.Points.Last().Identifier != enroutePoint.Identifier)
                {
                    distance += CalculateDistance(wrapper.Path.Points.Last().Position, enroutePoint.Position);
                }
                if (sidStar.SimpleType == ESIDSTAR.SIDOrSTAR.STAR && wrapper.Path.Points.First().Identifier != enroutePoint.Identifier)
                {
                    distance += CalculateDistance(wrapper.Path.Points.First().Position, enroutePoint.Position);
                }
            }

            if (runwayConnection != null)
            {
                // For a SID the runway side is the first point; for a STAR it is the last.
                if (sidStar.SimpleType == ESIDSTAR.SIDOrSTAR.SID && wrapper.Path.Points.First().Identifier != runwayConnection.Identifier)
                {
                    distance += CalculateDistance(wrapper.Path.Points.First().Position, runwayConnection.Position);
                }
                if (sidStar.SimpleType == ESIDSTAR.SIDOrSTAR.STAR && wrapper.Path.Points.Last().Identifier != runwayConnection.Identifier)
                {
                    distance += CalculateDistance(wrapper.Path.Points.Last().Position, runwayConnection.Position);
                }
            }

            return distance;
        }

        /// <summary>
        /// Distance units are whatever clsPosition.GCDistanceTo returns; only latitude and
        /// longitude are used.
        /// </summary>
        private double CalculateDistance(ISphericalCoordinate fromCoordinate, ISphericalCoordinate toCoordinate)
        {
            clsPosition fromClsPosition = new clsPosition(fromCoordinate.Latitude, fromCoordinate.Longitude);
            clsPosition toClsPosition = new clsPosition(toCoordinate.Latitude, toCoordinate.Longitude);

            return fromClsPosition.GCDistanceTo(toClsPosition);
        }

        /// <summary>
        /// Joins the parts with hyphens in path order: runway first for a SID, the enroute point
        /// first for a STAR. Missing parts are left out. For procedure ABC1A, runway RW27 and point
        /// XYZ, a SID gives RW27-ABC1A-XYZ and a STAR gives XYZ-ABC1A-RW27.
        /// </summary>
        private string GetWrapperIdentifier(ESIDSTAR sidStar, IRunway runwayConnection, string enroutePointIdentifier)
        {
            if (sidStar == null)
            {
                return string.Empty;
            }

            // With neither a runway nor an enroute point, only the procedure identifier is shown.
            if (runwayConnection == null && string.IsNullOrEmpty(enroutePointIdentifier))
            {
                return sidStar.Identifier;
            }

            if (sidStar.SimpleType == ESIDSTAR.SIDOrSTAR.SID)
            {
                if (runwayConnection == null)
                {
                    return sidStar.Identifier + "-" + enroutePointIdentifier;
                }
                if (string.IsNullOrEmpty(enroutePointIdentifier))
                {
                    return runwayConnection.Identifier + "-" + sidStar.Identifier;
                }
                return runwayConnection.Identifier + "-" + sidStar.Identifier + "-" + enroutePointIdentifier;
            }
            
            if (runwayConnection == null)
            {
                return enroutePointIdentifier + "-" + sidStar.Identifier;
            }
            if (string.IsNullOrEmpty(enroutePointIdentifier))
            {
                return sidStar.Identifier + "-" + runwayConnection.Identifier;
            }
            return enroutePointIdentifier + "-" + sidStar.Identifier + "-" + runwayConnection.Identifier;
        }
        
        /// <summary>
        /// Leaves the calculation to the procedure entity; unlike the cached rows, the caller
        /// chooses whether the missed approach is included.
        /// </summary>
        public ASLength Distance(IRunway runwayConnection, IPoint enrouteTransitionPoint, bool shouldIncludeMissedApproach)
        {
            return SidStar.Distance(runwayConnection, enrouteTransitionPoint, shouldIncludeMissedApproach);
        }
    }
}
