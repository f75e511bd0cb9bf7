/*
 * Shows a preview map whose tile providers come from per-user configuration, and fits the view to
 * the airports, route and waypoints bound to its layers. The constructor builds a base-map
 * provider and an FIR-border provider, then subscribes to zoom, layer-generation, visibility and
 * load events. Each time a layer's container generation status changes, the FIR provider is added
 * or removed to match RouteViewModel.ShouldShowFIRBorders. Until the user zooms by hand, that same
 * event also recomputes curBestView, a rectangle enclosing all the points. setView applies this
 * rectangle and raises a flag so that its own zoom is not taken for a user zoom. Dispose sets a
 * flag that stops further view changes and then detaches the handlers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.UIUtilities.Map;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;
using ConfigurationUtilities;

namespace SelnoTix.FlightPlanning.View
{
    public partial class PreviewItem_MapView : IDisposable
    {
        public PreviewItem_MapView(ASInterfaces.UserInterfaces.IUser user)
        {
            InitializeComponent();
            string zoomSetting = System.Configuration.ConfigurationManager.AppSettings["mapMaxTileLevel"];
            // The default tile level is 20. A missing, non-numeric or non-positive setting keeps
            // it, so "0" gives 20 and "15" gives 15.
            int zoomLevel = 20;
            if (!String.IsNullOrEmpty(zoomSetting))
            {
                if (int.TryParse(zoomSetting, out int s) && s > 0)
                    zoomLevel = s;
            }

            var mapUrlSettings = ConfigurationUtilities.ConfigurationHelper.GetMapUrlSettings(user);
            // When both URLs are blank, the method returns before any provider is created or any
            // handler is attached, so FIR toggling and auto-zoom never run for this instance.
            if (string.IsNullOrWhiteSpace(mapUrlSettings.MapUIrl) && string.IsNullOrWhiteSpace(mapUrlSettings.FIRMapUrl))
            {
                return;
            }

            // The FIR provider is always built here, even when it is not shown, so the layer
            // handler can add it later.
            _FIRMap = new MapBoxProvider(mapUrlSettings.FIRMapUrl, zoomLevel);
            var mapUI = new MapBoxProvider(mapUrlSettings.MapUIrl, zoomLevel);

            RadMap.Providers.Add(mapUI);
            if (mapUrlSettings.DefaultShowFIRMap)
            {
                RadMap.Providers.Add(_FIRMap);
                _ShowFIRMap = true;
            }

            RadMap.ZoomChanged += radMap_ZoomChanged;
            RouteLayer.ItemContainerGenerator.StatusChanged += ItemContainerGenerator_StatusChanged;
            AirportLayer.ItemContainerGenerator.StatusChanged += ItemContainerGenerator_StatusChanged;
            IsVisibleChanged += MapView_IsVisibleChanged;
            Loaded += MapView_Loaded;
        }

        private MapBoxProvider _FIRMap;
        /// <summary>
        /// Tracks whether _FIRMap is currently in RadMap.Providers, so the provider is never added
        /// twice or removed when absent.
        /// </summary>
        private bool _ShowFIRMap;

        #region Autozoom

        /// <summary>
        /// Set by any zoom that setView did not cause. Once it is true, the best view is no longer
        /// recomputed.
        /// </summary>
        private bool m_HasUserZoomed;
        private bool m_IsAutoZoomInProgress;
        /// <summary>
        /// Holds the last computed fit rectangle, and stays at its default value until both the
        /// route and airport layers have generated their containers.
        /// </summary>
        LocationRect curBestView;

        /// <summary>
        /// Executes on load control.
        /// </summary>
        private void MapView_Loaded(object sender, RoutedEventArgs e)
        {
            setView();
        }

        private void radMap_ZoomChanged(object sender, EventArgs e)
        {
            // Zoom events raised while setView is calling RadMap.SetView come from the auto-zoom
            // and are not counted as a user zoom.
            if (m_IsAutoZoomInProgress)
            {
                return;
            }

            // ReSharper disable once RedundantCheckBeforeAssignment
            if (!m_HasUserZoomed)
            {
                m_HasUserZoomed = true;
            }
        }

        /// <summary>
        /// Executes on visible changed.
        /// </summary>
        private void MapView_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (!IsVisible)
            {
                return;
            }

            // Visibility and load still call setView after a user zoom, so the map returns to the
            // last computed best view when it is shown again.
            setView();
        }

        /// <summary>
        /// Executes on populate layer.
        /// </summary>
        private void ItemContainerGenerator_StatusChanged(object sender, EventArgs e)
        {
            var viewModel = DataContext as RouteViewModel;
            if (viewModel != null)
            {
                // Runs on every status change of either layer, before the user-zoom check, so the
                // FIR borders follow the view model even after the user has zoomed.
                if (viewModel.ShouldShowFIRBorders)
                {
                    if (_ShowFIRMap == false)
                    {
                        RadMap.Providers.Add(_FIRMap);
                        _ShowFIRMap = true;
                    }
                }
                else if (_ShowFIRMap)
                {
                    RadMap.Providers.Remove(_FIRMap);
                    _ShowFIRMap = false;
                }
            }

            if (m_HasUserZoomed)
            {
                return;
            }

            // Waits until both the route and airport layers have generated their containers. The
            // waypoints layer is read below but its status is not checked.
            if (RouteLayer.ItemContainerGenerator.Status == System.Windows.Controls.Primitives.GeneratorStatus.ContainersGenerated
                && AirportLayer.ItemContainerGenerator.Status == System.Windows.Controls.Primitives.GeneratorStatus.ContainersGenerated)
            {
                var boundingBox = new ASBoundingBox();

                var routePoints = RouteLayer.ItemsSource as IEnumerable<ASMapLine>;
                var waypoints = WaypointsLayer.ItemsSource as IEnumerable<ASMapPoint>;
                var airportPoints = AirportLayer.ItemsSource as IEnumerable<ASMapPoint>;
                List<ISphericalCoordinate> points = new List<ISphericalCoordinate>();

                if (airportPoints != null)
                {
                    foreach (var p in airportPoints.Select(p => p.RealLocation))
                    {
                        boundingBox.IncludePoint(p);
                        points.Add(p);
                    }
                    // With exactly two airports and still an empty box, the code adds two corners
                    // one degree outside them. For airports at (50,8) and (50,8), it adds (51,9)
                    // and (49,7).
                    if (boundingBox.IsEmpty && points.Count() == 2)
                    {
                        boundingBox.IncludePoint(new ASSphereCoord2D<double>(points[0].Latitude + 1, points[0].Longitude + 1));
                        boundingBox.IncludePoint(new ASSphereCoord2D<double>(points[1].Latitude - 1, points[1].Longitude - 1));
                    }
                }

                if (routePoints != null)
                {
                    foreach (var line in routePoints)
                    {
                        foreach (var p in line.MapPoints)
                        {
                            // Route points are copied into new ASSphereCoord2D<double> values
                            // built from the latitude and longitude of RealLocation.
                            var l = new ASSphereCoord2D<double>(p.RealLocation.Latitude, p.RealLocation.Longitude);
                            boundingBox.IncludePoint(l);
                            points.Add(l);
                        }
                    }
                }
                if (waypoints != null)
                {
                    foreach (var p in waypoints.Select(p => p.RealLocation))
                    {
                        boundingBox.IncludePoint(p);
                        points.Add(p);
                    }
                }
                // An empty box gives default Location values for both corners.
                var upperLeft = GetUpperLeftLocation(boundingBox);
                var lowerRight = GetLowerRightLocation(boundingBox);

                // An exception is written to the console and rethrown, so it still reaches the
                // code that raised the status event.
                try
                {
                    curBestView = new LocationRect(upperLeft, lowerRight);
                    setView();
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex);
                    throw;
                }
            }
        }

        private Location GetUpperLeftLocation(ASBoundingBox boundingBox)
        {
            var upperLeft = new Location();
            if (boundingBox.IsEmpty)
            {
                return upperLeft;
            }

            upperLeft = new Location(boundingBox.Top, boundingBox.Left);
            return upperLeft;
        }

        private Location GetLowerRightLocation(ASBoundingBox boundingBox)
        {
            var lowerRight = new Location();

            if (boundingBox.IsEmpty)
            {
                return lowerRight;
            }

            lowerRight = new Location(boundingBox.Bottom, boundingBox.Right);

            // When the box crosses the 180° meridian, 360 is added to the right edge so that it
            // lies east of the left edge. With Left 170 and Right -170, the lower-right longitude
            // becomes 190.
            if (boundingBox.IsCrossing180)
            {
                lowerRight = new Location(boundingBox.Bottom, boundingBox.Right + 360);
            }

            return lowerRight;
        }

        private void setView()
        {
            // Skipped once Dispose has started, because RadMap may already be disposed.
            if (isDispoing)
                return;

            
            try
            {
                // Applies only a rectangle that differs from the default LocationRect, that is,
                // one set by the layer handler.
                if (curBestView != new LocationRect())
                {
                    m_IsAutoZoomInProgress = true;
                    RadMap.SetView(curBestView);
                }
            }
            catch (Exception exception)
            {
                s_Log.Debug("Exception occurred in MapView.setView: " + exception);
            }
            finally
            {
                // The flag is cleared in finally, so a failed SetView does not leave later user
                // zooms ignored. The exception itself is logged at debug level and swallowed.
                m_IsAutoZoomInProgress = false;
            }
        }

        #endregion

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // Any state other than Collapsed, including Hidden, makes the next click collapse the
            // overlay.
            if (Overlay.Visibility == Visibility.Collapsed)
            {
                Overlay.Visibility = Visibility.Visible;
            }
            else
            {
                Overlay.Visibility = Visibility.Collapsed;
            }
        }

        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(PreviewItem_MapView));
        bool isDispoing;

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Set first so that any event firing during disposal finds setView disabled.
                isDispoing = true;
                RadMap.Dispose();
                RadMap.ZoomChanged -= radMap_ZoomChanged;
                RouteLayer.ItemContainerGenerator.StatusChanged -= ItemContainerGenerator_StatusChanged;
                AirportLayer.ItemContainerGenerator.StatusChanged -= ItemContainerGenerator_StatusChanged;
                IsVisibleChanged -= MapView_IsVisibleChanged;
                BindingOperations.ClearAllBindings(this);
            }
            catch (Exception ex)
            {
                // If any step throws, the steps after it are skipped and the exception is logged
                // as a warning instead of propagating.
                s_Log.Warning("Sometimes, RAD map gets angry when disposed :-(", ex);
            }
        }
    }
}
