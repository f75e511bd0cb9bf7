/*
 * Builds the map overlays for the route view model and passes route updates on to the per-route
 * models. UpdateNATTracks, UpdateAirportPoints and UpdateMapEllipses each read the flight data
 * controller's flight log and flight spec and write the results into cache properties such as
 * OrganizedTrackLinesCache, AirportPointsCache, ETOPSAirportPointsCache and MapEllipsesCache. The
 * airport and ellipse updates build a fresh list and assign it in one step. The NAT track update
 * runs under m_NatTracksLock and first empties the existing caches. The preview item creates a map
 * view whose data context is this view model, and Dispose releases the controllers and that view.
 */
using AS.WPF;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack;
using SelnoTix.Domain.ASNAV.Mediator;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        #region Properties

        /// <summary>
        /// Rebuilds the NAT track line and waypoint caches from the currently enabled directions
        /// and colours the tracks that run against the flight's direction. It does nothing without
        /// a flight log. Otherwise it clears both caches first, so turning off both directions
        /// leaves them empty rather than stale.
        /// </summary>
        public void UpdateNATTracks()
        {
            if (m_FlightDataController.FlightLog == null)
            {
                return;
            }

            // The lock keeps two concurrent rebuilds from clearing and refilling the same cache
            // lists at the same time.
            lock(m_NatTracksLock)
            {
                var logger = ASLogManager.Instance.GetLogger(typeof(RouteViewModel));

                if(OrganizedTrackLinesCache != null)
                {
                    logger.DebugFormat("OrganizedTrackLinesCache is cleared");
                    OrganizedTrackLinesCache.Clear();
                }

                if(OrganizedTrackPointsCache != null)
                {
                    logger.DebugFormat("OrganizedTrackPointsCache is cleared");
                    OrganizedTrackPointsCache.Clear();
                }


                // The caches were already cleared above, so returning here leaves the map with no
                // track lines and no track points.
                if(!ShouldShowEastboundNATTracks && !ShouldShowWestboundNATTracks)
                {
                    return;
                }

                // Collects the track identifier labels and the waypoint images for every cached
                // line. It becomes OrganizedTrackPointsCache only when at least one line exists.
                var allPoints = new List<ASMapitem>();

                IEnumerable<ASMapLine> eastboundTrackLines = null;
                IEnumerable<ASMapLine> westboundTrackLines = null;

                if(ShouldShowEastboundNATTracks)
                {
                    logger.DebugFormat("Getting eastbound NAT track lines");
                    eastboundTrackLines = GetEastboundNATTrackLines();
                }

                if(ShouldShowWestboundNATTracks)
                {
                    logger.DebugFormat("Getting westbound NAT track lines");
                    westboundTrackLines = GetWestboundNATTrackLines();
                }


                // The flight direction decides which set counts as opposite: for an eastbound
                // route the westbound lines are recoloured, and otherwise the eastbound ones are.
                // Each recolouring is guarded by its direction's flag because the line collection
                // for a hidden direction was never fetched and is still null.
                if(IsFlightRouteEastbound(m_FlightDataController.FlightLog))
                {
                    if(ShouldShowWestboundNATTracks)
                    {
                        logger.DebugFormat("Mark westbound NAT tracks as opposite");
                        MarkLinesAsOpposite(westboundTrackLines);
                    }
                }
                else
                {
                    if(ShouldShowEastboundNATTracks)
                    {
                        logger.DebugFormat("Mark eastbound NAT tracks as opposite");
                        MarkLinesAsOpposite(eastboundTrackLines);
                    }
                }

                //make Cache
                OrganizedTrackLinesCache = new List<ASMapLine>();

                if(ShouldShowEastboundNATTracks)
                {
                    logger.DebugFormat("Adding eastbound NAT tracks to cache");
                    foreach(var eLine in eastboundTrackLines)
                    {
                        OrganizedTrackLinesCache.Add(eLine);
                    }
                }

                if(ShouldShowWestboundNATTracks)
                {
                    logger.DebugFormat("Adding westbound NAT tracks to cache");
                    foreach(var wLine in westboundTrackLines)
                    {
                        OrganizedTrackLinesCache.Add(wLine);
                    }
                }

                if(OrganizedTrackLinesCache != null && OrganizedTrackLinesCache.Any())
                {
                    logger.DebugFormat("OrganizedTrackLinesCache contains {0} elements", OrganizedTrackLinesCache.Count);

                    // The waypoint bitmap is loaded once and shared by every waypoint image
                    // created below.
                    var bitmapImage = BitmapLoader.Instance.Load(WAYPOINT_IMAGE_NAME, ImageCategory.RouteView);

                    foreach(var currentLine in OrganizedTrackLinesCache)
                    {
                        // A line with at least one point gets a "TRACK " label placed at its first
                        // point, offset from that point and limited to the same zoom range as the
                        // waypoints. A line with no points gets no label, and a line whose point
                        // list is null is skipped entirely by the check below.
                        if(currentLine.MapPoints != null && currentLine.MapPoints.Any())
                        {
                            var firstPointOnTrack = currentLine.MapPoints.First();
                            var trackIdentifierLabel = new ASMapLabel()
                            {
                                RealLocation = firstPointOnTrack.RealLocation,
                                PointLabel = "TRACK " + currentLine.Description,
                                ToolTip = "TRACK " + currentLine.Description,
                                XOffSet = -0.5,
                                YOffSet = 0.22,
                                PointZoomRange = new ZoomRange() { Min = NATTRACK_WAYPOINT_MIN_ZOOM, Max = MAX_ZOOM },
                                TextZoomRange = new ZoomRange() { Min = NATTRACK_WAYPOINT_MIN_ZOOM, Max = MAX_ZOOM },
                            };

                            allPoints.Add(trackIdentifierLabel);
                        }

                        if(currentLine.MapPoints == null)
                        {
                            continue;
                        }

                        // Each track point becomes an image point that uses its description as
                        // both label and tooltip. It is shown only between
                        // NATTRACK_WAYPOINT_MIN_ZOOM and MAX_ZOOM.
                        foreach(var nat in currentLine.MapPoints)
                        {
                            var natWaypoint = new ASImageMapPoint()
                            {
                                RealLocation = nat.RealLocation,
                                PointLabel = nat.Description,
                                ToolTip = nat.Description,
                                PointImage = bitmapImage,
                                PointZoomRange = new ZoomRange() { Min = NATTRACK_WAYPOINT_MIN_ZOOM, Max = MAX_ZOOM },
                                TextZoomRange = new ZoomRange() { Min = NATTRACK_WAYPOINT_MIN_ZOOM, Max = MAX_ZOOM }
                            };

                            allPoints.Add(natWaypoint);
                        }
                    }

                    logger.DebugFormat("Adding {0} waypoints to OrganizedTrackPointsCache", allPoints.Count);

                    //make Cache
                    OrganizedTrackPointsCache = allPoints;
                }

            }
        }

        /// <summary>
        /// Sets every given line's colour to NATTRACK_OPPOSITE_COLOR in place. It is called for
        /// both eastbound and westbound collections despite the parameter name, and the changed
        /// line objects are the same ones later added to the cache.
        /// </summary>
        private void MarkLinesAsOpposite(IEnumerable<ASMapLine> westboundTrackLines)
        {
            foreach (var trackLine in westboundTrackLines)
            {
                trackLine.Color = NATTRACK_OPPOSITE_COLOR;
            }
        }

        /// <summary>
        /// Classifies the route by the angle from the first point of the route's flight path to its
        /// last point, in degrees as CalculateAngle returns it. The range 0 to 180 inclusive counts
        /// as eastbound. For example, 90 and both bounds 0 and 180 return true, while 270 or any
        /// negative value returns false.
        /// </summary>
        private bool IsFlightRouteEastbound(EFlightLog flightLog)
        {
            var flightCenterline = flightLog.Route.FlightPath;
            var angle = flightCenterline.FirstPoint.CalculateAngle(flightCenterline.LastPoint);
            if (angle.Degree >= 0 && angle.Degree <= 180)
            {
                return true;
            }

            return false;
        }




        /// <summary>
        /// Asks the NAT track manager for the eastbound publication. Any exception is logged as a
        /// warning and replaced by a new empty eastbound publication, so callers get an object
        /// instead of an exception.
        /// </summary>
        private IENATTrackPublication GetEastboundNATTrackPublication()
        {

            try
            {
                return MNATTrackManager.Instance.GetEastboundNatTrackPublication();
            }
            catch (Exception ex)
            {
                s_Log.Warning("Unable to parse east bound NAT tracks", ex);
                return new EEastboundNatTrackPublication();
            }
        }

        /// <summary>
        /// Does the same as the eastbound accessor for the westbound publication: a failure is
        /// logged and an empty westbound publication is returned.
        /// </summary>
        private IENATTrackPublication GetWestboundNATTrackPublication()
        {
            try
            {
                return MNATTrackManager.Instance.GetWestboundNatTrackPublication();
            }
            catch (Exception ex)
            {
                s_Log.Warning("Unable to parse west bound NAT tracks", ex);
                return new EWestboundNatTrackPublication();
            }
        }


        /// <summary>
        /// Reads and writes the flight data controller's ShowAllRouteTypes flag directly, with no
        /// field of its own. The setter raises the change event only when the value actually
        /// differs, so assigning the current value again notifies nobody.
        /// </summary>
        public bool ShowAllTypesOfCompanyRoutes
        {
            get
            {
                return FlightDataController.ShowAllRouteTypes;
            }
            set
            {
                if (FlightDataController.ShowAllRouteTypes != value)
                {
                    FlightDataController.ShowAllRouteTypes = value;
                    // The event carries the class-qualified property name built from the lambda,
                    // so it stays correct if the property is renamed.
                    RaiseShowAllRouteTypesChangedEvent(PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => ShowAllTypesOfCompanyRoutes));
                }
            }
        }

        /// <summary>
        /// Invokes the handler with the property name as the sender argument and empty event args.
        /// With no subscriber attached it is a no-op.
        /// </summary>
        public void RaiseShowAllRouteTypesChangedEvent(string property)
        {
            if (m_ShowAllRouteTypesEvent != null)
            {
                m_ShowAllRouteTypesEvent(property, EventArgs.Empty);
            }
        }

        #endregion


        /// <summary>
        /// Creates a new map preview view for the controller's user on every call and keeps it in
        /// m_MapView, which replaces any earlier reference. The view binds to this view model, and
        /// only the most recent one is disposed in Dispose.
        /// </summary>
        private UserControl CreateMapPreviewContent()
        {
            m_MapView = new PreviewItem_MapView(m_FlightDataController.User);
	        m_MapView.DataContext = this;
	        return m_MapView;
        }

        /// <summary>
        /// Each alternate model is updated only if it exists; a missing alternate is skipped.
        /// </summary>
        public void UpdateAlternateRoutesDepartureProcedure()
        {
            if (Alternate1Model != null)
                Alternate1Model.UpdateRoutesDepartureProcedure();

            if (Alternate2Model != null)
                Alternate2Model.UpdateRoutesDepartureProcedure();
        }

        /// <summary>
        /// Forwards the runway change to the model matching the route type; any other route type
        /// does nothing. The chosen model is not null-checked here, so it must exist for the type
        /// passed in.
        /// </summary>
        public void UpdateRoutesFromDestinationRunway(SpecificRouteType routeType)
        {
            if (routeType == SpecificRouteType.Destination)
                DestinationModel.UpdateRoutesDestinationRunway();

            if (routeType == SpecificRouteType.Alternate1)
                Alternate1Model.UpdateRoutesDestinationRunway();

            if (routeType == SpecificRouteType.Alternate2)
                Alternate2Model.UpdateRoutesDestinationRunway();

            if (routeType == SpecificRouteType.DepartureAlternate)
                DepartureAlternateModel.UpdateRoutesDestinationRunway();
        }

        /// <summary>
        /// Updates flight rules on each of the four route models that exists, skipping any that are
        /// null.
        /// </summary>
        public void UpdateFlightRulesOnRoutes()
        {
            DestinationModel?.UpdateFlightRulesOnRoutes();
            Alternate1Model?.UpdateFlightRulesOnRoutes();
            Alternate2Model?.UpdateFlightRulesOnRoutes();
            DepartureAlternateModel?.UpdateFlightRulesOnRoutes();
        }

        #region Dispose
             
        /// <summary>
        /// Only the explicit disposal path releases the flight data controller, the four per-route
        /// controllers, the route data controller behind m_PDPRouteDataController and the preview
        /// map view. Each null one is skipped. With disposing false nothing is released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_FlightDataController?.Dispose();
                m_DestinationRouteController?.Dispose();
                m_Alternate1RouteDataController?.Dispose();
                m_Alternate2RouteDataController?.Dispose();
                m_DeparturealternateRouteDataController?.Dispose();
                m_PDPRouteDataController?.Dispose();
                m_MapView?.Dispose();
            }
        }


        /// <summary>
        /// Suppresses finalization after disposing, because the managed resources have already been
        /// released.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region IPreviewEnabledViewModel Members

       /// <summary>
       /// Creates the preview descriptor on first access and returns the same instance afterwards.
       /// Its UI factory and refresh callback point back into this view model, and it always
       /// reports data as available.
       /// </summary>
       public ASPreviewItem PreviewItem
       {
            get
            {
                if(m_PreviewItem == null)
                {
                    m_PreviewItem = new ASPreviewItem()
                    {
                        Header = FlightPlanning.Strings.FlightView_ItemHeader_Map,
                        GenerateUIElement = CreateMapPreviewContent,
                        RefreshContent = RefreshPreview,
                        IsDataAvailable = true
                    };
                }
                return m_PreviewItem;
            }
        }

        #endregion


        /// <summary>
        /// Fetches the airport manager once, using the departure time and user current at first
        /// access. Later changes to the departure time do not replace the cached instance.
        /// </summary>
        public Domain.Airport.AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = Domain.Airport.AirportManager.GetInstance(FlightDataController.DepartureTime, FlightDataController.User);
                }
                return m_AirportManagerInstance;
            }
        }


        #region MAPS

        /// <summary>
        /// Rebuilds the airport markers into a new list that replaces AirportPointsCache at the
        /// end, so a marker that no longer applies disappears. Each named airport is added only
        /// when both the airport and its position are set. ETOPS airports go to their own cache,
        /// and adequate airports, temporary airports and a reclearance decision point are added to
        /// the main list.
        /// </summary>
        private void UpdateAirportPoints(TemporaryEtopsCircleChangedEventArgs args)
        {
            var newAirportPointsCache = new List<ASMapPoint>();
            // The departure airport is left out for reclearance flights; the selected decision
            // point is drawn with the departure image at the end instead.
            if(m_FlightDataController.DepartureAirport != null && !m_FlightDataController.FlightSpec.IsReclearenceFlight && m_FlightDataController.DepartureAirport.Position != null)
            {
                var departureAirportMapPoint = CreateAirportMapItem(m_FlightDataController.DepartureAirport,MAIN_AIRPORT_MIN_ZOOM, DEPARTURE_IMAGE_NAME);
                newAirportPointsCache.Add(departureAirportMapPoint);
            }

            if(m_FlightDataController.DestinationAirport != null && m_FlightDataController.DestinationAirport.Position != null)
            {
                var destinationAirportMapPoint = CreateAirportMapItem(m_FlightDataController.DestinationAirport, MAIN_AIRPORT_MIN_ZOOM, DESTINATION_IMAGE_NAME);
                newAirportPointsCache.Add(destinationAirportMapPoint);
            }

            if(m_FlightDataController.ALT1 != null && m_FlightDataController.ALT1.Position != null)
            {
                var alt1AirportMapPoint = CreateAirportMapItem(m_FlightDataController.ALT1, ALTERNATE_AIRPORT_MIN_ZOOM, ALTERNATE_IMAGE_NAME);
                newAirportPointsCache.Add(alt1AirportMapPoint);
            }

            if(m_FlightDataController.ALT2 != null && m_FlightDataController.ALT2.Position != null)
            {
                var alt2AirportMapPoint = CreateAirportMapItem(m_FlightDataController.ALT2, ALTERNATE_AIRPORT_MIN_ZOOM, ALTERNATE_IMAGE_NAME);
                newAirportPointsCache.Add(alt2AirportMapPoint);
            }

            if(m_FlightDataController.DALT != null && m_FlightDataController.DALT.Position != null)
            {
                var daltAirportMapPoint = CreateAirportMapItem(m_FlightDataController.DALT, ALTERNATE_AIRPORT_MIN_ZOOM, ALTERNATE_IMAGE_NAME);
                newAirportPointsCache.Add(daltAirportMapPoint);
            }

            if(m_FlightDataController.FlightSpec.ERAAirport != null && m_FlightDataController.FlightSpec.ERAAirport.Position != null)
            {
                var eraAirportMapPoint = CreateAirportMapItem(m_FlightDataController.FlightSpec.ERAAirport as EAirport, ALTERNATE_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);
                newAirportPointsCache.Add(eraAirportMapPoint);
            }

            if(m_FlightDataController.FlightSpec.RCFAirport != null && m_FlightDataController.FlightSpec.RCFAirport.Position != null)
            {
                var rcfAirportMapPoint = CreateAirportMapItem(m_FlightDataController.FlightSpec.RCFAirport as EAirport, ALTERNATE_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);
                newAirportPointsCache.Add(rcfAirportMapPoint);
            }

            if(m_FlightDataController.FlightSpec.RCFAlternate != null && m_FlightDataController.FlightSpec.RCFAlternate.Position != null)
            {
                var rcfAltAirportMapPoint = CreateAirportMapItem(m_FlightDataController.FlightSpec.RCFAlternate as EAirport, ALTERNATE_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);
                newAirportPointsCache.Add(rcfAltAirportMapPoint);
            }

            if (m_FlightDataController.FlightSpec.PDPEnrouteAlternateAirport != null && m_FlightDataController.FlightSpec.PDPEnrouteAlternateAirport.Position != null)
            {
                var pdpEnrouteAltAirportMapPoint = CreateAirportMapItem(m_FlightDataController.FlightSpec.PDPEnrouteAlternateAirport as EAirport, ALTERNATE_AIRPORT_MIN_ZOOM, ALTERNATE_IMAGE_NAME);
                newAirportPointsCache.Add(pdpEnrouteAltAirportMapPoint);
            }

            
            var newETOPSAirportPointsCache = new List<ASMapPoint>();
            // When a temporary ETOPS circle change supplies args, its airport list is used and
            // needs an aircraft. Otherwise the list comes from the flight log's main log, and only
            // when at least one ETOPS circle is shown.
            if(args != null)
            {
                if (m_FlightDataController.Aircraft != null && args.EtopsAirportList != null)
                {
                    foreach (var item in args.EtopsAirportList)
                    {
                        // Each identifier is looked up through the airport manager, and the result
                        // is drawn with the ETOPS image and minimum zoom.
                        var currentAirport = AirportManagerInstance.GetAirportByICAO(item.Identifier);
                        var airportMapPoint = CreateAirportMapItem(currentAirport, ETOPS_AIRPORT_MIN_ZOOM, ETOPS_IMAGE_NAME);
                        newETOPSAirportPointsCache.Add(airportMapPoint);
                    }
                }
            }
            else if(m_FlightDataController.FlightLog != null)
            {
                if(ShowOnMapETOPSCircle0 || ShowOnMapETOPSCircle1 || ShowOnMapETOPSCircle2 || ShowOnMapETOPSCircleCustom)
                {
                    List<IETOPAirport> etopsAirportsOnRoute = null;
                    if (m_FlightDataController.FlightLog.MainLogContent.MainLog != null && m_FlightDataController.Aircraft != null && m_FlightDataController.FlightSpec.ExOPSAirportList != null)
                    {
                        etopsAirportsOnRoute = m_FlightDataController.FlightLog.MainLogContent.MainLog.FLT.GetETOPSAirports();
                        if (etopsAirportsOnRoute != null)
                        {
                            foreach (var item in etopsAirportsOnRoute)
                            {
                                var currentAirport = AirportManagerInstance.GetAirportByICAO(item.ICAO);
                                var airportMapPoint = CreateAirportMapItem(currentAirport, ETOPS_AIRPORT_MIN_ZOOM, ETOPS_IMAGE_NAME);
                                newETOPSAirportPointsCache.Add(airportMapPoint);
                            }
                        }
                    }
                }
            }
            // The ETOPS cache is replaced only when ETOPS circles are enabled or the call came
            // from a temporary circle change. Otherwise the previous ETOPS markers stay as they
            // were.
            if (ShowOnMapETOPSCirclesEnabled || args != null)
            {
                ETOPSAirportPointsCache = newETOPSAirportPointsCache;
            }

            //Adequate airport calculations for flight on map
            if (ShouldShowAdequateAirports)
            {
                IEnumerable<NavigationDatabase.Interfaces.IAirport> calculatedAirportList = null;
                // Picks one source of adequate airports, in this order: the main log's calculated
                // list when calculated airports are requested and the list exists, then a
                // non-empty user-defined list, then the available list. If the calculated branch
                // is taken but its list is empty, nothing is drawn and the other sources are not
                // tried.
                if(m_ShowCalculatedAirports && m_FlightDataController.FlightLog != null && m_FlightDataController.FlightLog.MainLogContent.MainLog != null && m_FlightDataController.FlightLog.MainLogContent.MainLog.AdequateAirports != null)
                {
                    var etopsAirportsOnRoute = m_FlightDataController.FlightLog.MainLogContent.MainLog.AdequateAirports;
                    if (etopsAirportsOnRoute != null && etopsAirportsOnRoute.Any())
                    {
                        var airportList = new List<NavigationDatabase.Interfaces.IAirport>();
                        foreach (var item in etopsAirportsOnRoute)
                        {
                            var currentAirport = AirportManagerInstance.GetAirportByICAO(item.ICAO);
                            airportList.Add(currentAirport);
                        }
                        calculatedAirportList = airportList;
                    }
                }
                else if(m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList != null && m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList.Any())
                {
                    calculatedAirportList = m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList;
                }
                else if(m_FlightDataController.FlightSpec.AvailableAdequateAirportList != null)
                {
                    calculatedAirportList = m_FlightDataController.FlightSpec.AvailableAdequateAirportList;
                }

                if(calculatedAirportList != null)
                {
                    foreach (var item in calculatedAirportList)
                    {
                        // Only entries that are EAirport instances are drawn; other airport
                        // implementations are skipped.
                        var currentAirport = item as EAirport;
                        if(currentAirport != null)
                        {
                            var apmpiMapItem = CreateAirportMapItem(currentAirport, ALTERNATE_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);

                            newAirportPointsCache.Add(apmpiMapItem);
                        }
                    }
                }
            }

            if (m_FlightDataController.TemporaryMapItems != null)
            {
                // Temporary map items are searched for EAirport entries only, and each one is
                // drawn with the alternate zoom and image.
                foreach (var item in m_FlightDataController.TemporaryMapItems.Items)
                {
                    var otherAirport = item as EAirport;
                    if (otherAirport != null)
                    {
                        var otherMapPoint = CreateAirportMapItem(otherAirport, ALTERNATE_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);
                        newAirportPointsCache.Add(otherMapPoint);
                    }
                }
            }

            if(m_FlightDataController.FlightSpec.IsReclearenceFlight && m_FlightDataController.FlightSpec.ReclearanceInFlightSelectedDecisionPoint != null && m_FlightDataController.FlightSpec.ReclearanceInFlightSelectedDecisionPoint.Position != null)
            {
                // A user airport is created with placeholder identity fields and then moved to the
                // decision point's 2D sphere position. This lets the decision point be drawn
                // through the same airport marker path with the departure image.
                var userAirport = new Domain.Airport.EUserAirport(new EPoint(1, 1, 1, "", "", "ZZZZ", "", "", "", "USER DEFINED DEP"), false, "", NavigationDatabase.Interfaces.AirportTypeEnum.AUR, "0", false, "");
                userAirport.SetPosition(m_FlightDataController.FlightSpec.ReclearanceInFlightSelectedDecisionPoint.Position.SpherePos2D);
                var userMapItem = CreateAirportMapItem(userAirport, MAIN_AIRPORT_MIN_ZOOM, DEPARTURE_IMAGE_NAME);
                newAirportPointsCache.Add(userMapItem);
            }

            AirportPointsCache = newAirportPointsCache;
        }

        /// <summary>
        /// Gathers the ERA ellipse, the ETOPS ellipses for the given args, the adequate airport
        /// ellipses and the single-engine ellipses into a new list. The ETOPS ellipses come from
        /// args, which may be null.
        /// </summary>
        private void UpdateMapEllipses(TemporaryEtopsCircleChangedEventArgs args)
        {
            var newMapEllipsesCache = new List<ASMapEllipse>();
            
           

            //ERA Ellipsis
            var eraEllipse = getERAEllipse();
            if(eraEllipse != null)
                newMapEllipsesCache.Add(eraEllipse);

            //ETOPS ellipisie
            foreach (var ellipse in getETOPSEllipses(args))
            {
                newMapEllipsesCache.Add(ellipse);
            }

      
            foreach(var ellipse in getAdequateAirportEllipses())
            {
                newMapEllipsesCache.Add(ellipse);
            }

            foreach (var ellipse in getSingleEngineOpsAirportEllipses())
            {
                newMapEllipsesCache.Add(ellipse);
            }

            // The same gate as for ETOPS airport points: without enabled ETOPS circles or a
            // temporary change, the existing ellipse cache is kept, including its ERA and adequate
            // airport ellipses.
            if (ShowOnMapETOPSCirclesEnabled || args != null)
	        {
                MapEllipsesCache = newMapEllipsesCache;
	        }
        }


        /// <summary>
        /// Returns a dashed, half-transparent ring for ERA flights, or null when the flight is not
        /// ERA or the flight log, its nav events or its flight path are missing.
        /// </summary>
        private ASMapEllipse getERAEllipse()
        {
            ASMapEllipse eraEllipse = null;
            //ERA Ellipsis
            if (m_FlightDataController.FlightSpec.IsERAFlight && m_FlightDataController.FlightLog != null && m_FlightDataController.FlightLog.NavEvents != null && m_FlightDataController.FlightLog.NavEvents.Any() && m_FlightDataController.FlightLog.FlightPath != null)
            {
                // The ellipse size is 0.2 × 2, so 0.4 of the last nav event's accumulated
                // distance. For example, a final accumulated distance of 2500 NM gives 1000 NM for
                // both width and height, which keeps the shape a circle.
                var eraeraEllipse = m_FlightDataController.FlightLog.NavEvents.Last().AccumulatedDistance * 0.2 * 2;
                // The centre is the point CalculateIntermediatePoint returns for fraction 0.75 of
                // the flight log's flight path.
                var etopsCenter = m_FlightDataController.FlightLog.FlightPath.CalculateIntermediatePoint(0.75);

                eraEllipse = new ASMapEllipse()
                {
                    RealCenterPoint = etopsCenter.SpherePos2D,
                    Fill = new SolidColorBrush(Colors.Transparent),
                    Width = eraeraEllipse.In<NauticalMile>(),
                    Stroke = new SolidColorBrush((Color)ColorConverter.ConvertFromString(RCF_ERA_COLOR)),
                    StrokeThickness = 1.5,
                    Height = eraeraEllipse.In<NauticalMile>(),
                    StrokeDashArray = "2",
                    Opacity = 0.5,
                };
            }
            return eraEllipse;
        }        
        #endregion
    }
}
