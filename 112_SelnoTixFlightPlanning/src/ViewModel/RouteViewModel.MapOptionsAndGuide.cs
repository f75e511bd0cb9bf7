/*
 * Builds the map and preview state for the route screen: it picks which adequate airports to show,
 * gathers the route lines drawn on the map, exposes the preview toggles, and reports a validation
 * state for the guide. Almost everything reads from or writes to the shared
 * m_FlightDataController, mainly its FlightSpec and FlightLog. UpdateMapLines does work only when
 * a flight log exists, and it replaces RouteLinesCache as a whole. The toggle setters follow one
 * sequence: store the value, raise change notification, then call RefreshPreview so the preview
 * redraws from the new state. The ETOPS circle toggles write straight into
 * FlightSpec.ETOPSCirclesStructual, under the keys 0, 1 and 2, or into ETOPSCircleCustom, so the
 * flight spec holds that state rather than this view model.
 */
using SelnoTix.Domain.ASMediator;
using System.Collections.Generic;
using System.Linq;
using Telerik.Windows.Controls;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using System;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        #region private methods

        /// <summary>
        /// Chooses among three sources in a fixed order of precedence. When
        /// ShouldPrintAdequatesOnCharts is set, only the flight log's adequate list is used; if
        /// that list is null or empty the result is null, and the spec lists are not tried.
        /// Otherwise a non-empty user-defined list wins, and the available list comes last.
        /// </summary>
        private IEnumerable<SelnoTix.NavigationDatabase.Interfaces.IAirport> GetAdequateAirports()
        {
            // Stays null when no branch assigns it, so callers must handle a null result as well
            // as an empty one.
            IEnumerable<SelnoTix.NavigationDatabase.Interfaces.IAirport> adequateAirports = null;
            // echte Flight Log aDDQ
            if (this.m_FlightDataController.ShouldPrintAdequatesOnCharts)
            {
                // The log's adequate entries are used only for their ICAO codes; each is turned
                // into a full airport object below.
                var pointToAirport = this.m_FlightDataController.FlightLog.MainLogContent.MainLog.AdequateAirports;
                if (pointToAirport != null && pointToAirport.Any())
                {
                    var adequateList = new List<NavigationDatabase.Interfaces.IAirport>();
                    foreach (var adequatum in pointToAirport)
                    {
                        // Each airport is added in log order, exactly as GetAirportByICAO returns
                        // it; duplicates are not filtered and the return value is not checked.
                        var airport = AirportManagerInstance.GetAirportByICAO(adequatum.ICAO);
                        adequateList.Add(airport);
                    }
                    // A new list is built, so the result does not alias the log's collection in
                    // this branch.
                    adequateAirports = adequateList;
                }
            }
            //in eos flightpath calculation the aDDQ are are taken from the ASCA file via the UserDefinedAdequateAirportList
            else if (m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList != null && m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList.Any())
            {
                // An empty user-defined list falls through to the available list, because the
                // condition also requires Any().
                adequateAirports = m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList;
            }
            else if (m_FlightDataController.FlightSpec.AvailableAdequateAirportList != null)
            {
                // Only null is checked here, so an empty available list is returned as an empty
                // sequence rather than null.
                adequateAirports = m_FlightDataController.FlightSpec.AvailableAdequateAirportList;
            }
            return adequateAirports;
        }
        
        // gets route lines for the main route, ALT routes, ERA, RCF, direct line to ALTs
        private void UpdateMapLines()
        {
            // Lines are appended in the order of the blocks below: destination, ALT1, ALT2,
            // departure alternate, PDP, great-circle, direct alternate lines, ERA, RCF, PDP
            // en-route alternate, visualisation routes, then draft routes. The cache then receives
            // this list with null entries removed, so a creator that returns null only drops its
            // own line.
            var result = new List<SelnoTix.FlightPlanning.ViewModel.Map.ASMapLine>();

            // With no flight log the method returns without touching RouteLinesCache, so lines
            // from an earlier call stay in place.
            if (FlightDataController.FlightLog != null)
            {
                // main route

                // route lines based in the flight path
                // the selection of flight paths is not always existing if showing numerous PDPs 
                if (FlightDataController.FlightSpec.FlightRoute != null)
                {
                    // Built only when the spec has a flight route; the other sequence-based lines
                    // each depend on their own log sequence.
                    var flightPathlineJup =CreateDestinationLine();
                    result.Add(flightPathlineJup);
                }

                // alternate 1
                if (FlightDataController.FlightLog.Alternate1Sequence != null)
                {
                    var alternate1Line = CreateAlternate1Line();
                    result.Add(alternate1Line);
                }

                // alternate 2
                if (FlightDataController.FlightLog.Alternate2Sequence != null)
                {
                    var alternate2Line = CreateAlternate2Line();
                    result.Add(alternate2Line);
                }

                // departure alternate
                if (FlightDataController.FlightLog.DepartureAlternateSequence != null)
                {
                    var departureAlternateLine = CreateDepartureAlternateLine();
                    result.Add(departureAlternateLine);
                }

                // splitted flight path
                if (FlightDataController.FlightSpec.IsPDPPlanningFlight && 
                    FlightDataController.FlightSpec.PDPRoute != null && 
                    FlightDataController.FlightLog.PDPSequence != null)
                {
                    // Needs all three conditions: a PDP planning flight, a PDP route and a PDP
                    // sequence in the log.
                    var pdpFlightpathLine = CreatePDPLine();
                    result.Add(pdpFlightpathLine);
                }

                // GCD line
                var mainGCDLine = getMainGCDLine();
                // getMainGCDLine may give null, and that case simply adds nothing.
                if (mainGCDLine != null)
                {
                    result.Add(mainGCDLine);
                }

                // direct line to ALT
                if (FlightDataController.ALT1 != null)
                {
                    // Direct lines join the destination to ALT1 and ALT2, and the departure
                    // airport to DALT. All three share the alternate colour,
                    // ALTERNATE_ROUTE_MIN_ZOOM and the same trailing "2" argument.
                    var direktLine = CreateDirectLine(FlightDataController.DestinationAirport, FlightDataController.ALT1, ALTERNATE_ROUTE_MIN_ZOOM, ALTERNATE_COLOR, "2");
                    result.Add(direktLine);
                }

                if (FlightDataController.ALT2 != null)
                {
                    var direktLine = CreateDirectLine(FlightDataController.DestinationAirport, FlightDataController.ALT2, ALTERNATE_ROUTE_MIN_ZOOM, ALTERNATE_COLOR, "2");
                    result.Add(direktLine);
                }

                if (FlightDataController.DALT != null)
                {
                    var direktLine = CreateDirectLine(FlightDataController.DepartureAirport, FlightDataController.DALT, ALTERNATE_ROUTE_MIN_ZOOM, ALTERNATE_COLOR, "2");
                    result.Add(direktLine);
                }

                // ERA routes
                if (FlightDataController.FlightSpec.IsERAFlight
                    && FlightDataController.FlightSpec.ERAAirport is not null)
                {
                    // The ERA line starts at the flight-path point returned for the fixed argument
                    // 0.75 and runs to the ERA airport's position. The line is drawn whenever ERA
                    // is set, whatever the route looks like.
                    var eraStartPosition = FlightDataController.FlightLog.FlightPath.CalculateIntermediatePoint(0.75);
                    var eraVisLayer = CreateDirectLine(eraStartPosition.SpherePos2D, FlightDataController.FlightSpec.ERAAirport.Position, RCF_ERA_MIN_ZOOM, RCF_ERA_COLOR);
                    result.Add(eraVisLayer);
                }

                // RCF routes
                if (FlightDataController.FlightSpec.IsReducedContingencyFuel)
                {
                    if (FlightDataController.FlightLog != null && FlightDataController.FlightLog.NavEvents != null && FlightDataController.FlightLog.NavEvents.Any())
                    {
                        // Takes the first nav event whose waypoint Id equals the spec's
                        // RCFWaypoint. If no event matches, or the RCF airport is missing, no line
                        // is drawn from the route.
                        var waypoint = FlightDataController.FlightLog.NavEvents.FirstOrDefault(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null && n.NAVPosition.WayPoint.Id == FlightDataController.FlightSpec.RCFWaypoint);
                        if (waypoint != null && FlightDataController.FlightSpec.RCFAirport != null)
                        {
                            var direktLine = CreateDirectLine(waypoint.Position, FlightDataController.FlightSpec.RCFAirport.Position, RCF_ERA_MIN_ZOOM, RCF_ERA_COLOR);
                            result.Add(direktLine);
                        }
                    }
                    
                    // This airport-to-alternate line is independent of the waypoint search above.
                    // It is drawn even when no matching nav event was found.
                    if ((FlightDataController.FlightSpec.RCFAirport is not null) 
                        && (FlightDataController.FlightSpec.RCFAlternate is not null))
                    {
                        var direktLine = CreateDirectLine(FlightDataController.FlightSpec.RCFAirport, FlightDataController.FlightSpec.RCFAlternate, RCF_ERA_MIN_ZOOM, RCF_ERA_COLOR);
                        result.Add(direktLine);
                    }
                }

                // PDP en-route alternate
                if (FlightDataController.FlightSpec.IsPDPPlanningFlight &&
                    FlightDataController.FlightSpec.PDPPoint != null && FlightDataController.FlightSpec.PDPEnrouteAlternateAirport != null)
                {
                    // Uses the alternate colour but DESTINATION_ROUTE_MIN_ZOOM, unlike the other
                    // alternate direct lines, and runs from the PDP point to the PDP en-route
                    // alternate.
                    EFlightSpecification flightSpec = FlightDataController.FlightSpec;
                    var pdpAltDirektLine = CreateDirectLine(flightSpec.PDPPoint.Position, flightSpec.PDPEnrouteAlternateAirport.Position, DESTINATION_ROUTE_MIN_ZOOM, ALTERNATE_COLOR, "2");
                    result.Add(pdpAltDirektLine);
                }

                // Every line from CreateRouteViewMapLines is appended as given; any nulls among
                // them are removed by the final filter.
                if (FlightDataController.MapVisualisationRoutes != null && FlightDataController.MapVisualisationRoutes.Any())
                {
                    var routeLines = CreateRouteViewMapLines();
                    foreach (var routeLine in routeLines)
                    {
                        result.Add(routeLine);
                    }
                }

                // Draft route lines are added last, after all flight-log-based lines.
                if (FlightDataController.DraftRoutes != null && FlightDataController.DraftRoutes.Any())
                {
                    var resolvedRouteLines = CreateResolvedRouteLines();
                    foreach (var resolvedRouteLine in resolvedRouteLines)
                    {
                        result.Add(resolvedRouteLine);
                    }
                }

                // if flightpath is zero, then on click of marker for FPL detail view after flight plan is restored, map will crash, as
                //route line will be null.
                RouteLinesCache = result.Where(l => l != null).ToList();
            }
        }
        #endregion


        #region public properties

        /* Preview Control */
        public bool ShouldShowEastboundNATTracks
        {
            // Both NAT toggles store the flag, notify bindings, and redraw the preview on every
            // set, even when the value does not change.
            get { return m_ShouldShowEastboundNatTracks; }
            set
            {
                m_ShouldShowEastboundNatTracks = value;
                RaisePropertyChanged(() => ShouldShowEastboundNATTracks);
                RefreshPreview();
            }
        }
        public bool ShouldShowWestboundNATTracks
        {
            get { return m_ShouldShowWestboundNatTracks; }
            set
            {
                m_ShouldShowWestboundNatTracks = value;
                RaisePropertyChanged(() => ShouldShowWestboundNATTracks);
                RefreshPreview();
            }
        }
        public string EastboundValidityPeriod
        {
            get
            {
                // Gives an empty string when the publication is missing, is not an eastbound
                // publication, or has no message identifier. Otherwise ValidFrom and ValidTo are
                // each formatted with "G" and joined by " to ".
                var eastTrack = (this.GetEastboundNATTrackPublication() as SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack.EEastboundNatTrackPublication);

                if (eastTrack == null)
                {
                    return string.Empty;
                }
                if (eastTrack.OrganizedTrackMessageIdentifier == null)
                {
                    return string.Empty;
                }
                return string.Format("{0} to {1}", eastTrack.OrganizedTrackMessageIdentifier.ValidFrom.ToString("G"), eastTrack.OrganizedTrackMessageIdentifier.ValidTo.ToString("G"));
            }

        }
        public string WestboundValidityPeriod
        {
            get
            {
                // Mirrors the eastbound property, using the westbound publication and its type.
                var westTrack = (this.GetWestboundNATTrackPublication() as SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack.EWestboundNatTrackPublication);

                if (westTrack == null)
                {
                    return string.Empty;
                }
                if (westTrack.OrganizedTrackMessageIdentifier == null)
                {
                    return string.Empty;
                }
                return string.Format("{0} to {1}", westTrack.OrganizedTrackMessageIdentifier.ValidFrom.ToString("G"), westTrack.OrganizedTrackMessageIdentifier.ValidTo.ToString("G"));
            }

        }

        /// <summary>
        /// Each circle text setter also raises AircraftWithETOPSSelected, because that property is
        /// computed from these backing fields and has no setter of its own.
        /// </summary>
        public string TextETOPSCircle0
        {
            get
            {
                return m_textETOPSCircle0;
            }
            set
            {
                m_textETOPSCircle0 = value;
                RaisePropertyChanged(() => TextETOPSCircle0);
                RaisePropertyChanged(() => AircraftWithETOPSSelected);
            }
        }

        public string TextETOPSCircle1
        {
            get
            {
                return m_textETOPSCircle1;
            }
            set
            {
                m_textETOPSCircle1 = value;
                RaisePropertyChanged(() => TextETOPSCircle1);
                RaisePropertyChanged(() => AircraftWithETOPSSelected);
            }
        }

        public string TextETOPSCircle2
        {
            get
            {
                return m_textETOPSCircle2;
            }
            set
            {
                m_textETOPSCircle2 = value;
                RaisePropertyChanged(() => TextETOPSCircle2);
                RaisePropertyChanged(() => AircraftWithETOPSSelected);
            }
        }

        /// <summary>
        /// Changing the custom text still notifies AircraftWithETOPSSelected, although the custom
        /// text field is not part of that property's test.
        /// </summary>
        public string TextCustomETOPsCircle
        {
            get
            {
                return m_textCustomCircle;
            }
            set
            {
                m_textCustomCircle = value;
                RaisePropertyChanged(() => TextCustomETOPsCircle);
                RaisePropertyChanged(() => AircraftWithETOPSSelected);
            }
        }

        public bool AircraftWithETOPSSelected
        {
            get
            {
                // True when any of the three circle texts is non-null, so an empty string counts,
                // or when a custom circle exists. The custom circle text itself is not tested.
                if (m_textETOPSCircle0 != null || m_textETOPSCircle1 != null || m_textETOPSCircle2 != null || ShowETOPSCustom)
                {
                    return true;
                }
                return false;
            }
        }

        public bool AircraftWithSETSelected
        {
            get
            {
                // Returns false when the controller, the spec or the aircraft is missing.
                // Otherwise the aircraft's single-engine report flag decides.
                if (FlightDataController == null || FlightDataController.FlightSpec == null || FlightDataController.Aircraft == null)
                {
                    return false;
                }

                return FlightDataController.Aircraft.ShouldPrintSingleEngineOpsReport;

            }
        }


        /// <summary>
        /// Plain field access with no change notification and no preview refresh.
        /// </summary>
        public bool ShowOnMapETOPSCirclesEnabled
        {
            get { return m_ShowOnMapETOPSCirclesEnabled; }
            set { m_ShowOnMapETOPSCirclesEnabled = value; }
        }

        public bool ShowOnMapETOPSCircle0
        {
            get
            {
                // Defaults to true when there is no controller, no spec, no circle dictionary, or
                // no entry under key 0. A missing circle therefore reads as shown.
                bool bReturn = true;
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(0))
                    {
                        bReturn = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnMap;
                    }
                }

                return bReturn;
            }
            set
            {
                // The value is stored only when circle 0 exists, yet notification, the ETOPS
                // changed event and the refresh still run. Reading the property back then gives
                // the default true.
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(0))
                    {
                        m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnMap = value;
                    }

                }
                RaisePropertyChanged(() => ShowOnMapETOPSCircle0);
                // The event argument names the property under ETPETOPSAirportSelectorViewModel,
                // not this class, so listeners see that class name.
                m_FlightDataController.RaiseCustomETOPSChangedEvent(AS.WPF.PropertyNameHelper.GetClassAndPropertyName<ETPETOPSAirportSelectorViewModel, bool>(t => ShowOnMapETOPSCircle0));
                RefreshPreview();
            }
        }

        public bool ShowOnMapETOPSCircle1
        {
            get
            {
                // Same rule as circle 0, but for dictionary key 1.
                bool bReturn = true;
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(1))
                    {
                        bReturn = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnMap;
                    }
                }

                return bReturn;
            }
            set
            {
                // When key 1 is absent, the assignment is skipped while the event and the refresh
                // still fire.
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(1))
                    {
                        m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnMap = value;
                    }
                }
                RaisePropertyChanged(() => ShowOnMapETOPSCircle1);
                m_FlightDataController.RaiseCustomETOPSChangedEvent(AS.WPF.PropertyNameHelper.GetClassAndPropertyName<ETPETOPSAirportSelectorViewModel, bool>(t => ShowOnMapETOPSCircle1));

                RefreshPreview();
            }
        }

        public bool ShowOnMapETOPSCircle2
        {
            get
            {
                // Same rule as circle 0, but for dictionary key 2.
                bool bReturn = true;
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(2))
                    {
                        bReturn = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnMap;
                    }
                }

                return bReturn;
            }
            set
            {
                // When key 2 is absent, the assignment is skipped while the event and the refresh
                // still fire.
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(2))
                    {
                        m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnMap = value;
                    }
                }
                RaisePropertyChanged(() => ShowOnMapETOPSCircle2);
                m_FlightDataController.RaiseCustomETOPSChangedEvent(AS.WPF.PropertyNameHelper.GetClassAndPropertyName<ETPETOPSAirportSelectorViewModel, bool>(t => ShowOnMapETOPSCircle2));
                RefreshPreview();
            }
        }

        public bool ShowOnMapETOPSCircleCustom
        {
            get
            {
                // Defaults to false, unlike the three numbered circles, which default to true when
                // absent.
                bool bReturn = false;
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
                {
                    bReturn = m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnMap;
                }

                return bReturn;
            }
            set
            {
                // Writes through to the custom circle object in the spec; with no custom circle,
                // only the notification, event and refresh happen.
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
                {
                    m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnMap = value;
                }
                RaisePropertyChanged(() => ShowOnMapETOPSCircleCustom);
                m_FlightDataController.RaiseCustomETOPSChangedEvent(AS.WPF.PropertyNameHelper.GetClassAndPropertyName<ETPETOPSAirportSelectorViewModel, bool>(t => ShowOnMapETOPSCircleCustom));
                RefreshPreview();
            }
        }

        public bool ShowOnMapETPPoints
        {
            get
            {
                // Defaults to true unless a log, a spec and a circle dictionary exist and at least
                // one circle is defined (key 0, 1 or 2, or custom). In that case the result
                // requires both ETP waypoints in the log and the stored flag. For example, with
                // circle 1 defined, the flag true and no ETP waypoints, the result is false.
                bool bReturn = true;
                if (m_FlightDataController != null && m_FlightDataController.FlightLog != null && m_FlightDataController.FlightSpec != null
                    && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(0) || m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(1)
                        || m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(2) || m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
                    {
                        bReturn = ((m_FlightDataController.FlightLog.ETPWaypoints != null && m_FlightDataController.FlightLog.ETPWaypoints.Any()) 
                            && m_ShowOnMapETPPoints);
                    }
                }

                return bReturn;
            }
            set
            {
                // The flag is stored only under the same conditions the getter tests. Otherwise
                // the value is dropped, while the ETP event and the refresh still fire.
                if (m_FlightDataController != null && m_FlightDataController.FlightLog != null && m_FlightDataController.FlightSpec != null 
                    && m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
                {
                    if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(0) || m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(1)
                        || m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(2) || m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
                    {
                        m_ShowOnMapETPPoints = value;

                    }
                }
                RaisePropertyChanged(() => ShowOnMapETPPoints);
                m_FlightDataController.RaiseETPPointsChangedEvent(AS.WPF.PropertyNameHelper.GetClassAndPropertyName<ETPETOPSAirportSelectorViewModel, bool>(t => ShowOnMapETPPoints));
                RefreshPreview();
            }
        }

        /// <summary>
        /// Only redraws the preview; unlike the other toggles it raises no property change.
        /// </summary>
        public bool ShowCalculatedAirports
        {
            get { return m_ShowCalculatedAirports; }
            set
            {
                m_ShowCalculatedAirports = value;
                RefreshPreview();
            }
        }

        public bool ShowETOPSCustom
        {
            get {

                // True exactly when the spec holds a custom ETOPS circle object; there is no
                // setter, so it follows the spec.
                bool bReturn = false;
                if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null && 
                    m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
                {
                    bReturn = true;
                   
                }

                return bReturn;
            }
        }

        /// <summary>
        /// The adequate airport, single-engine airport and FIR border toggles all follow the same
        /// pattern: store, notify, refresh the preview.
        /// </summary>
        public bool ShouldShowAdequateAirports
        {
            get
            {
                return m_ShouldShowAdequateAirports;
            }
            set
            {
                m_ShouldShowAdequateAirports = value;
                RaisePropertyChanged(() => ShouldShowAdequateAirports);
                RefreshPreview();
            }
        }

        public bool ShouldShowSingleEngineOpsAirports
        {
            get
            {
                return m_ShouldShowSingleEngineOpsAirports;
            }
            set
            {
                m_ShouldShowSingleEngineOpsAirports = value;
                RaisePropertyChanged(() => ShouldShowSingleEngineOpsAirports);
                RefreshPreview();
            }
        }

        public bool ShouldShowFIRBorders
        {
            get
            {
                return m_ShouldShowFIRBorders;
            }
            set
            {
                m_ShouldShowFIRBorders = value;
                RaisePropertyChanged(() => ShouldShowFIRBorders);
                RefreshPreview();
            }
        }

        /// <summary>
        /// Plain auto-properties with no change notification, one per route kind.
        /// </summary>
        public SpecificRouteTypeModel DestinationModel { get; set; }
        public SpecificRouteTypeModel Alternate1Model { get; set; }
        public SpecificRouteTypeModel Alternate2Model { get; set; }
        public SpecificRouteTypeModel DepartureAlternateModel { get; set; }
        public SpecificRouteTypeModel PDPModel { get; set; }


        public IMassUnit DefaultMassUnit
        {
            get
            {
                // Read from the aircraft type on each access, so it follows the current aircraft.
                return FlightDataController.Aircraft.Type.WeightUnit;
            }
        }

        public ICurrencyUnit DefaultCurrencyUnit
        {
            get
            {
                // Taken directly from the current flight spec on each access.
                return FlightDataController.FlightSpec.DefaultCurrencyUnit;
            }
        }
        #endregion


        #region IGuideEnabledViewModel implementation
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            // Every guide change is accepted, with no condition.
            return true;
        }

        public ValidationState GetValidationState()
        {
            // Five checks are combined. An alternate route counts as valid when that alternate
            // airport is not set, so a flight without ALT2 passes the ALT2 check.
            bool navStateValid = m_FlightDataController.GetSelectedRoutesNavValideState;
            bool isDestRouteValid = m_DestinationRouteController.SelectedRoute != null;
            bool isAlt1RouteValid = (m_FlightDataController.ALT1 == null) || (m_Alternate1RouteDataController.SelectedRoute != null);
            bool isAlt2RouteValid = (m_FlightDataController.ALT2 == null) || (m_Alternate2RouteDataController.SelectedRoute != null);
            // The distance check runs through the destination route controller's own
            // FlightDataController reference, not through m_FlightDataController.
            bool flightLogDistanceValid = m_DestinationRouteController.FlightDataController.IsFlightLogDestinationRouteDistanceValid();
            // RouteValid requires all five checks to pass.
            if (navStateValid && isDestRouteValid && isAlt1RouteValid && isAlt2RouteValid && flightLogDistanceValid)
            {
                return ValidationState.RouteValid;
            }

            // When the destination route and every required alternate route are selected, a
            // failing nav state or distance check gives RouteInvalid. A missing route selection
            // gives ActionNeeded, whatever the nav and distance checks say.
            if (isDestRouteValid && isAlt1RouteValid && isAlt2RouteValid)
            {
                if (!navStateValid || !flightLogDistanceValid)
                {
                    if (!flightLogDistanceValid)
                    {
                        // A fatal message with the spec's UniqueId is sent on each evaluation with
                        // an invalid distance, so repeated validation sends it again each time.
                        CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.CEFATAL, Strings.FlightCalculation_RouteDistanceNotValid, m_FlightDataController?.FlightSpec?.UniqueId); 
                    }
                    return ValidationState.RouteInvalid;
                }
            }
            // Reached when a required route selection is missing, for example when ALT1 is set but
            // no alternate 1 route is selected.
            return ValidationState.ActionNeeded;
        }

        /// <summary>
        /// Method is invokend if selection within map layer item has been changed
        /// </summary>
        /// <param name="selectedGuideType">Type of selected guide</param>
        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {

        }
        #endregion
    }
}
