/*
 * Builds the map preview for a route from several layers: airports, ETOPS airports, route lines,
 * organized tracks, waypoints and ellipses. RefreshPreview runs the Update steps first and then
 * DrawAllObjects, which works only from the private cache lists. DrawAllObjects gathers real
 * coordinates from the caches and decides once whether they span the 180° meridian. It then
 * re-projects every cached item with that flag and publishes each cache as a fresh observable
 * collection for binding. Airspace geographies become Telerik polygons on a separate path, and the
 * airport search properties raise notifications that make bindings re-read the lazily built PDP
 * airport list.
 */
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Types;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlTypes;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        private double CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            // The distance comes from the coordinate's own CalcDistanceTo, and every call passes
            // the same false argument.
            return fromPosition.CalcDistanceTo(toPosition, false);
        }

        private bool AreEqual(ISphericalCoordinate firstCoordinate, ISphericalCoordinate secondCoordinate)
        {
            // A null on either side gives false, so two null coordinates are not considered equal.
            if (firstCoordinate == null || secondCoordinate == null)
            {
                return false;
            }

            // double.Epsilon is the smallest positive double, so this is effectively an exact
            // match: 10.0 against 10.0000001 returns false.
            if (Math.Abs(firstCoordinate.Latitude - secondCoordinate.Latitude) < double.Epsilon && Math.Abs(firstCoordinate.Longitude - secondCoordinate.Longitude) < double.Epsilon)
            {
                return true;
            }

            return false;
        }

        private IEnumerable<ASMapLine> GetEastboundNATTrackLines()
        {
            // The eastbound and westbound getters differ only in which publication they read; both
            // share the same conversion into lines.
            var eastboundNATTrackPublication = GetEastboundNATTrackPublication();
            return GetNATTrackLinesFromPublication(eastboundNATTrackPublication);
        }

        private IEnumerable<ASMapLine> GetWestboundNATTrackLines()
        {
            var westboundNATTrackPublication = GetWestboundNATTrackPublication();
            return GetNATTrackLinesFromPublication(westboundNATTrackPublication);
        }

        private IEnumerable<ASMapLine> GetNATTrackLinesFromPublication(IENATTrackPublication natTrackPublication)
        {
            // Each track in the publication becomes one line, so an empty Tracks collection yields
            // an empty list.
            var natTrackLines = new List<ASMapLine>();
            foreach (var variableNatTrack in natTrackPublication.Tracks)
            {
                // Every track gets identical styling, with 0.6 opacity and visibility from zoom 0
                // up to MAX_ZOOM; only the description, taken from the track identifier, differs.
                var asMapLine = new ASMapLine()
                {
                    Description = variableNatTrack.Identifier.Name,
                    Color = NATTRACK_COLOR,
                    LineThickness = 1.5,
                    ZoomRange = new ZoomRange(0, MAX_ZOOM),
                    Opacity = 0.6
                };

                // Points are added in route order, so the drawn polyline follows the track's
                // sequence of route points.
                foreach (var routePoint in variableNatTrack.Route.RoutePointCollection)
                {

                    asMapLine.MapPoints.Add(new ASMapPoint() { RealLocation = routePoint.Position, Description = routePoint.Name });
                }
                natTrackLines.Add(asMapLine);
            }
            return natTrackLines;
        }

        public void RefreshPreview()
        {
            // Refreshing without event data passes null, which is forwarded to the airport and
            // ellipse update steps.
            RefreshPreview(null);
        }

        public void RefreshPreview(TemporaryEtopsCircleChangedEventArgs args)
        {
            // All the Update steps run before DrawAllObjects so that the caches it reads are
            // current when the meridian check and projection happen.
            UpdateAirportPoints(args);
            UpdateMapLines();
            UpdateNATTracks();
            UpdateWaypoints();
            UpdateMapEllipses(args);
            DrawAllObjects();
        }

        private void DrawAllObjects()
        {
            // The crossing decision is made once over all layers, so every layer is projected with
            // the same flag and lines stay aligned with airports. Organized track labels and
            // images are not part of this coordinate set, but they are still re-projected with the
            // flag.
            var allCoordinates = GetAllCoordinates();
            var isCrossing180 = IsCrossing180(allCoordinates);
            // Locations must be set before the Draw calls, because those calls publish the same
            // item instances to the bound collections.
            UpdateAllLocations(isCrossing180);
            DrawAirports(AirportPointsCache, ETOPSAirportPointsCache);
            DrawRouteLines(RouteLinesCache);
            DrawOrganizedTracks(OrganizedTrackPointsCache, OrganizedTrackLinesCache);
            DrawWaypoints(WaypointsCache);
            DrawMapEllipses(MapEllipsesCache);
        }

        private void DrawAirports(List<ASMapPoint> airportPointsCache, List<ASMapPoint> ETOPSairportPointsCache)
        {

            // The bound collection is replaced rather than cleared, which raises one property
            // change for the whole layer.
            if ((airportPointsCache == null || !airportPointsCache.Any()))
            {
                AirportPoints = new ObservableCollection<ASMapPoint>();
            }
            else
            {
                AirportPoints = new ObservableCollection<ASMapPoint>(airportPointsCache);
            }
            // ETOPS airports are appended after the regular ones; for example, 3 airports and 2
            // ETOPS airports give 5 items, with the ETOPS points last.
            if ((ETOPSairportPointsCache != null && ETOPSairportPointsCache.Any()))
            {
                var tempETOPSAirportPoints = new ObservableCollection<ASMapPoint>(ETOPSairportPointsCache);
                foreach (var point in tempETOPSAirportPoints)
                {
                    AirportPoints.Add(point);
                }
            }
        }

        private void DrawRouteLines(List<ASMapLine> routeLinesCache)
        {
            if ((routeLinesCache == null || !routeLinesCache.Any()))
            {
                RouteLines = new ObservableCollection<ASMapLine>();
                return;
            }
            RouteLines = new ObservableCollection<ASMapLine>(RouteLinesCache);
        }

        private void DrawOrganizedTracks(List<ASMapitem> organizedTrackPointsCache, List<ASMapLine> organizedTrackLinesCache)
        {
            // Lines and points are checked independently, so an empty line cache still lets the
            // track points be published.
            if ((organizedTrackLinesCache == null || !organizedTrackLinesCache.Any()))
            {
                OrganizedTrackLines = new ObservableCollection<ASMapLine>();
            }
            else
            {
                OrganizedTrackLines = new ObservableCollection<ASMapLine>(organizedTrackLinesCache);
            }
            if ((organizedTrackPointsCache == null || !organizedTrackPointsCache.Any()))
            {
                OrganizedTrackPoints = new ObservableCollection<ASMapitem>();
                return;
            }
            OrganizedTrackPoints = new ObservableCollection<ASMapitem>(organizedTrackPointsCache);
        }

        private void DrawWaypoints(List<ASMapPoint> waypointsCache)
        {
            if ((waypointsCache == null || !waypointsCache.Any()))
            {
                Waypoints = new ObservableCollection<ASMapPoint>();
                return;
            }
            Waypoints = new ObservableCollection<ASMapPoint>(waypointsCache);
        }

        private void DrawMapEllipses(List<ASMapEllipse> mapEllipsesCache)
        {
            if ((mapEllipsesCache == null || !mapEllipsesCache.Any()))
            {
                MapEllipses = new ObservableCollection<ASMapEllipse>();
                return;
            }
            MapEllipses = new ObservableCollection<ASMapEllipse>(mapEllipsesCache);
        }

        private void UpdateAllLocations(bool isCrossing180)
        {
            // Each branch skips a null or empty cache, so a layer that has never been filled is
            // left alone instead of throwing.
            if ((AirportPointsCache != null && AirportPointsCache.Any()))
            {
                AirportPointsCache.ForEach(p =>
                {
                    // Each point recomputes its display location from its real location using the
                    // shared meridian flag.
                    p.SetLocation(isCrossing180);
                });
            }
            if ((ETOPSAirportPointsCache != null && ETOPSAirportPointsCache.Any()))
            {
                ETOPSAirportPointsCache.ForEach(p =>
                {
                    p.SetLocation(isCrossing180);
                });
            }
            if ((RouteLinesCache != null && RouteLinesCache.Any()))
            {
                foreach (var asMapLine in RouteLinesCache)
                {
                    asMapLine.SetLocations(isCrossing180);
                }
            }
            if ((OrganizedTrackLinesCache != null && OrganizedTrackLinesCache.Any()))
            {
                foreach (var asMapLine in OrganizedTrackLinesCache)
                {
                    asMapLine.SetLocations(isCrossing180);
                }
            }
            if (OrganizedTrackPointsCache != null && OrganizedTrackPointsCache.Any())
            {
                foreach (var organizedTrackPoint in OrganizedTrackPointsCache)
                {
                    // The type test is an exact match, so subclasses of ASMapLabel or
                    // ASImageMapPoint, and any other ASMapitem type, keep their current location.
                    if (organizedTrackPoint.GetType().Equals(typeof(ASMapLabel)))
                    {
                        ((ASMapLabel) organizedTrackPoint).SetLocation(isCrossing180);
                    }
                    else if (organizedTrackPoint.GetType().Equals(typeof(ASImageMapPoint)))
                    {
                        ((ASImageMapPoint) organizedTrackPoint).SetLocation(isCrossing180);
                    }
                }
            }
            if ((WaypointsCache != null && WaypointsCache.Any()))
            {
                WaypointsCache.ForEach(p =>
                {
                    p.SetLocation(isCrossing180);
                });
            }
            if ((MapEllipsesCache != null && MapEllipsesCache.Any()))
            {
                MapEllipsesCache.ForEach(e =>
                {
                    // For ellipses only the centre point is recalculated; the ellipse size is not
                    // touched here.
                    e.SetCenterPoint(isCrossing180);
                });
            }
        }

        private bool IsCrossing180(List<ISphericalCoordinate> allCoordinates)
        {
            // The meridian test is delegated to GeoUtils over the combined list, which mixes
            // points from all layers in no geographic order.
            return GeoUtils.IsCrossing180MeridianLine(allCoordinates);
        }

        private List<ISphericalCoordinate> GetAllCoordinates()
        {
            // Coordinates are gathered layer by layer. Ellipses contribute only their real centre,
            // so an ellipse whose edge crosses the meridian while its centre does not has no
            // effect on the result.
            List<ISphericalCoordinate> tempCoordinates = new List<ISphericalCoordinate>();
            if ((AirportPointsCache != null && AirportPointsCache.Any()))
            {
                tempCoordinates.AddRange(AirportPointsCache.Select(p => p.RealLocation));
            }
            if ((ETOPSAirportPointsCache != null && ETOPSAirportPointsCache.Any()))
            {
                tempCoordinates.AddRange(ETOPSAirportPointsCache.Select(p => p.RealLocation));
            }
            if ((RouteLinesCache != null && RouteLinesCache.Any()))
            {
                foreach (var asMapLine in RouteLinesCache)
                {
                    tempCoordinates.AddRange(GetAllCoordinates(asMapLine));
                }
            }
            if ((OrganizedTrackLinesCache != null && OrganizedTrackLinesCache.Any()))
            {
                foreach (var asMapLine in OrganizedTrackLinesCache)
                {
                    tempCoordinates.AddRange(GetAllCoordinates(asMapLine));
                }
            }
            if ((WaypointsCache != null && WaypointsCache.Any()))
            {
                tempCoordinates.AddRange(WaypointsCache.Select(p => p.RealLocation));
            }
            if ((MapEllipsesCache != null && MapEllipsesCache.Any()))
            {
                tempCoordinates.AddRange(MapEllipsesCache.Select(e => e.RealCenterPoint));
            }
            return tempCoordinates;
        }

        private List<ISphericalCoordinate> GetAllCoordinates(ASMapLine mapLine)
        {
            var tempCoordinates = new List<ISphericalCoordinate>();
            // A null line or a line without points contributes nothing rather than throwing.
            if (mapLine == null || !mapLine.MapPoints.Any())
            {
                return tempCoordinates;
            }
            return mapLine.MapPoints.Select(c => c.RealLocation).ToList();
        }

        public void ClearAirspaces()
        {
            // Assigning a new empty list passes the setter's reference check, so bound views are
            // notified and drop all polygons.
            Airspaces = new List<MapPolygon>();
        }

        public void DrawGeographies(Dictionary<string, SqlGeography> airspaces)
        {
            // A null or empty dictionary returns early and leaves the existing Airspaces
            // unchanged; it does not clear them.
            if (airspaces == null || airspaces.Count == 0)
            {
                return;
            }
            List<MapPolygon> temp = new List<MapPolygon>();
            foreach (KeyValuePair<string, SqlGeography> entry in airspaces)
            {
                // SqlGeography ring and point indices are 1-based, so both loops run from 1
                // through the count inclusive. Each ring becomes its own polygon. A polygon with
                // an outer ring and one hole therefore yields two polygons that share the same
                // tooltip, so the hole becomes a separate shape rather than a cut-out.
                for (int i = 1; i <= entry.Value.NumRings(); i++)
                {
                    SqlGeography g = entry.Value.RingN(i);
                    MapPolygon pg = new MapPolygon();
                    pg.Points = new LocationCollection { };
                    for (int j = 1; j <= g.STNumPoints(); j++)
                    {
                        SqlGeography p = g.STPointN(j);
                        // Lat and Long are SqlDouble values and need the explicit cast to double
                        // before a Telerik Location can be built.
                        pg.Points.Add(new Location((double)p.Lat, (double)p.Long));
                    }
                    pg.ToolTip = entry.Key;
                    temp.Add(pg);
                }
            }
            // The whole list is built first and assigned once, so there is a single change
            // notification for all polygons.
            Airspaces = temp;
        }

        public List<MapPolygon> Airspaces
        {
            get
            {
                return m_Airspaces;
            }
            set
            {
                // Equality here is by reference, so changing the current list in place raises
                // nothing; only assigning a different list instance notifies bindings.
                if (Airspaces != value)
                {
                    m_Airspaces = value;
                    RaisePropertyChanged(() => Airspaces);
                }
            }
        }

        /// <summary>
        /// This cache holds the waypoint items whose real locations feed the meridian check;
        /// DrawWaypoints copies it into the bound Waypoints collection.
        /// </summary>
        private List<ASMapPoint> WaypointsCache { get; set; }

        public ObservableCollection<ASMapPoint> Waypoints
        {
            get { return m_Waypoints; }
            set
            {
                // Unlike Airspaces, this setter raises unconditionally, even when the same
                // collection instance is assigned again.
                m_Waypoints = value;
                RaisePropertyChanged(() => Waypoints);
            }
        }

        /// <summary>
        /// This cache and the ETOPS cache below are both merged into the single bound AirportPoints
        /// collection.
        /// </summary>
        private List<ASMapPoint> AirportPointsCache { get; set; }

        private List<ASMapPoint> ETOPSAirportPointsCache { get; set; }

        public ObservableCollection<ASMapPoint> AirportPoints
        {
            get { return m_AirportPoints; }
            set
            {
                m_AirportPoints = value;
                RaisePropertyChanged(() => AirportPoints);
            }
        }

        /// <summary>
        /// This cache holds map items of mixed types; only ASMapLabel and ASImageMapPoint entries
        /// are re-projected.
        /// </summary>
        private List<ASMapitem> OrganizedTrackPointsCache { get; set; }

        public ObservableCollection<ASMapitem> OrganizedTrackPoints
        {
            get { return m_OrganizedTrackPoints; }
            set
            {
                m_OrganizedTrackPoints = value;
                RaisePropertyChanged(() => OrganizedTrackPoints);
            }
        }

        /// <summary>
        /// Route line points feed both the meridian check and the per-line SetLocations
        /// re-projection.
        /// </summary>
        private List<ASMapLine> RouteLinesCache { get; set; }

        public ObservableCollection<ASMapLine> RouteLines
        {
            get { return m_RouteLines; }
            set
            {
                m_RouteLines = value;
                RaisePropertyChanged(() => RouteLines);
            }
        }

        private List<ASMapLine> OrganizedTrackLinesCache { get; set; }

        public ObservableCollection<ASMapLine> OrganizedTrackLines
        {
            get { return m_OrganizedTrackLines; }
            set
            {
                m_OrganizedTrackLines = value;
                RaisePropertyChanged(() => OrganizedTrackLines);
            }
        }

        public string PDPAirportSearchText
        {
            get
            {
                return m_PDPAirportSearchText;
            }
            set
            {
                if (m_PDPAirportSearchText != value)
                {
                    m_PDPAirportSearchText = value;
                    // Notifying PDPAirports makes bindings read the property again, which builds a
                    // new list filtered by the updated search text.
                    RaisePropertyChanged(() => PDPAirports);
                    RaisePropertyChanged(() => PDPAirportSearchText);
                }
            }
        }

        public bool ShouldIncludeBelowMinReqRwyLengthAirportsInList
        {
            get
            {
                return m_ShouldIncludeBelowMinReqRwyLengthAirportsInList;
            }
            set
            {
                // This setter raises its notifications even when the value has not changed, and it
                // also re-announces the search text and the airport list.
                m_ShouldIncludeBelowMinReqRwyLengthAirportsInList = value;
                RaisePropertyChanged(() => ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                RaisePropertyChanged(() => PDPAirportSearchText);
                RaisePropertyChanged(() => PDPAirports);
            }
        }

        /// <summary>
        /// Each read creates a new Lazy, so nothing is cached between reads: GetPDPAirports runs
        /// again for every caller that takes Value.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> PDPAirports { get { return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => GetPDPAirports()); } }
    }
}
