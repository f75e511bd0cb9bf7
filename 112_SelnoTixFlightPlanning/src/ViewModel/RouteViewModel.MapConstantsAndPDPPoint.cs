using SelnoTix.UIUtilities.ASAirportSelector;
namespace SelnoTix.FlightPlanning.ViewModel
{
    using SelnoTix.Controller.FlightDataController;
    using SelnoTix.Controller.RouteDataController;
    using SelnoTix.Domain.Airport;
    using SelnoTix.Domain.ASFlight.FlightEvent;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.FlightPlanning.ViewModel.PDPPlanning;
    using SelnoTix.FlightPlanningViewBaseClasses.Interface;
    using SelnoTix.UIInfrastructure;
    using SelnoTix.UIInfrastructure.ViewModels;
    using SelnoTix.UIUtilities.Preview_Control;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASGeometry.Coordinates;
    using SelnoTix.Utility.ASUnits.Length;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using GalaSoft.MvvmLight.Threading;
    using System;
    using System.Linq;
    using System.Collections.ObjectModel;
    using System.Threading;

    /// <summary>
    /// Provides information about destination and alternates and a view to enable the user to choose them.
    /// </summary>
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        /// <summary>
        /// Logger instance for the class
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(RouteViewModel));

        /// <summary> The image that will be used to mark the depature airport.</summary>
        private static string DEPARTURE_IMAGE_NAME = "ICAO-symbol-84-orange.png";
        /// <summary> The image that will be used to mark the destination airport.</summary>
        private static string DESTINATION_IMAGE_NAME = "ICAO-symbol-84-blue.png";
        /// <summary> The image that will be used to mark the alternate airports.</summary>
        private static string ALTERNATE_IMAGE_NAME = "ICAO-symbol-93-green.png";
        /// <summary> The image that will be used to mark the RCF ERA.</summary>
        private static string RCF_ERA_IMAGE_NAME = "ICAO-symbol-93-pink.png";
        /// <summary> The image that will be used to mark the normal waypoints.</summary>
        private static string WAYPOINT_IMAGE_NAME = "ICAO-symbol-121-on-request-blue.png";
        /// <summary> The image that will be used to mark the RCF Decision point that position itself is added.</summary>
        private static string RCF_DECISION_POINT_IMAGE_NAME = "ICAO-symbol-121-compulsory-blue.png";
        /// <summary> The image that will be used to mark ETOPS Airports.</summary>
        private static string ETOPS_IMAGE_NAME = "ICAO-symbol-93-black.png";

        /// <summary> The min zoom level that the departure and destination point will be visible in.</summary>
        private static int MAIN_AIRPORT_MIN_ZOOM = 1;
        /// <summary> The min zoom level that the same AWY waypoints for the dest ferry will be visible in.</summary>
        private static int SAME_AIRWAY_WAYPOINT_MIN_ZOOM = 9;
        /// <summary> The min zoom level that a waypoint will be visible in.</summary>
        private static int WAYPOINT_MIN_ZOOM = 5;
        /// <summary> The lower zoom level limit for the destination route.</summary>
        private static int DESTINATION_ROUTE_MIN_ZOOM = 2;
        /// <summary> The lower zoom level limit for the alternate route.</summary>
        private static int ALTERNATE_ROUTE_MIN_ZOOM = 5;
        /// <summary> The min zoom level that the alternate airports will be visible in.</summary>
        private static int ALTERNATE_AIRPORT_MIN_ZOOM = 5;
        /// <summary> The lower zoom level limit to show tha RCF Entry and Exit points in.</summary>
        private static int RCF_ERA_MIN_ZOOM = 6;
        /// <summary> The lower zoom level limit to show nattrack waypoints in.</summary>
        private static int NATTRACK_WAYPOINT_MIN_ZOOM = 5;

        /// <summary> The max zoom level that can be shown.</summary>
        private static int MAX_ZOOM = 20;


        /// <summary>
        /// Lower zoom limits for the PDP point and ETOPS airports; both stay visible from level 2
        /// upward.
        /// </summary>
        private static int PDPPOINT_MIN_ZOOM = 2;
        private static int ETOPS_AIRPORT_MIN_ZOOM = 2;
        /// <summary>
        /// The minimum distance required to interpolate at zoom level 1.
        /// Every time the required zoom level is increased, this limit is cut in half.
        /// </summary>
        private static int INTERPOLATION_DISTANCE = 50; // nm

        /// <summary>
        /// Interpolation distances are never halved below this many nautical miles. For example, 50
        /// at zoom 1 becomes 25, 12, 6, 3, and then stays at 2 from zoom 6 on.
        /// </summary>
        private static int INTERPOLATION_LOWER_LIMIT = 2;

        /// <summary>
        /// Colours are HTML hex strings (#RRGGBB) for the destination, alternate, RCF ERA and NAT
        /// track lines.
        /// </summary>
        public static string DESTIONATION_COLOR = "#1500FF";
        public static string ALTERNATE_COLOR = "#11A64D";
        public static string RCF_ERA_COLOR = "#EC46AA";
        public static string NATTRACK_COLOR = "#16470D";
        public static string NATTRACK_OPPOSITE_COLOR = "#CC0033";


        /// <summary>
        /// Builds the PDP alternate list from the current search text. The minimum runway length
        /// comes from the aircraft type, and the flag decides whether shorter-runway airports are
        /// kept. With no flight spec the list is empty.
        /// </summary>
        private ObservableCollection<NewAirportDisplayItem> GetPDPAirports()
        {
            if (FlightDataController?.FlightSpec == null)
                return new ObservableCollection<NewAirportDisplayItem>();

            EFlightSpecification flightSpec = FlightDataController.FlightSpec;
            ObservableCollection<NavigationDatabase.Interfaces.IAirport> airports = FindPDPAirports(m_PDPAirportSearchText);
            ASLength minReqRwyLength = FlightViewModel.GetMinimumRunwayLength(FlightDataController?.Aircraft?.Type);

            return FlightViewModel.ConvertAirportListToAirportDisplayItems(flightSpec.User,
                                                           airports,
                                                           null,
                                                           null,
                                                           minReqRwyLength,
                                                           ShouldIncludeBelowMinReqRwyLengthAirportsInList);
        }

        /// <summary>
        /// Returns matching airports minus the destination and minus every non-IFR airport. The
        /// "IfrAirports" set holds the ones to remove, not the ones kept.
        /// </summary>
        private ObservableCollection<NavigationDatabase.Interfaces.IAirport> FindPDPAirports(string searchString)
        {
            if (FlightDataController?.FlightSpec?.Aircraft == null)
                return new ObservableCollection<NavigationDatabase.Interfaces.IAirport>();

            // The search result is enumerated twice, once by Where and once by Except, so it
            // should be a stable collection rather than a one-shot query.
            var airports = AirportManagerInstance.GetAirports(searchString, false).Values.AsEnumerable();
            // DestinationAirport may still be unset; then only the non-IFR airports are removed.
            var IfrAirports = airports.Where(a => a.Identifier == FlightDataController.FlightSpec.DestinationAirport?.Identifier ||
                                                 !a.IFR);

            return new ObservableCollection<NavigationDatabase.Interfaces.IAirport>(airports.Except(IfrAirports));
        }


        /// <summary>
        /// Gets or sets the selected airport.
        /// </summary>
        /// <value>
        /// The selected airport.
        /// </value>
        public NewAirportDisplayItem SelectedPDPAirport
        {
            get
            {
                // There is no backing field; every read builds a fresh display item from the
                // spec's airport.
                if (FlightDataController?.FlightSpec?.PDPEnrouteAlternateAirport == null)
                    return null;

                return FlightViewModel.ConvertSingleAirportToAirportDisplayItem(
                                        FlightDataController?.FlightSpec.User, 
                                        FlightDataController?.FlightSpec.PDPEnrouteAlternateAirport as NavigationDatabase.Entity.EAirport,
                                        FlightDataController.Aircraft
                                        );
            }
            set
            {
                if (FlightDataController?.FlightSpec == null)
                    return;

                EFlightSpecification flightSpec = FlightDataController.FlightSpec;

                var airportChanged = false;

                // Clearing the selection always counts as a change, even when nothing was
                // selected.
                if (value == null)
                {
                    flightSpec.PDPEnrouteAlternateAirport = null;
                    airportChanged = true;
                }
                else
                {
                    // Choosing an airport when none was set before is not treated as a change, so
                    // no PDP reset or route clearing happens on the first pick.
                    if (flightSpec.PDPEnrouteAlternateAirport != null && 
                        value.Airport.Identifier != flightSpec.PDPEnrouteAlternateAirport?.Identifier)
                        airportChanged = true;

                    flightSpec.PDPEnrouteAlternateAirport = value.Airport;

                    RaisePropertyChanged(() => SelectedPDPAirport);
                }

                if (airportChanged)
                {
                    // A reset is flagged only once a calculation has been started, so a point
                    // computed for the old airport is invalidated.
                    if (HasPDPPointCalculationBeenStarted)
                    {
                        flightSpec.NeedPDPPlanningReset = true;
                        FlightDataController.SetPDPWarning("PDP Enroute Alternate Airport changed");
                    }

                    // The PDP routes were built for the previous alternate and are dropped
                    // whenever it changes.
                    PDPModel.ClearRoutes(true);
                }
            }
        }

        /// <summary>
        /// Gets or sets whether or not we should use isolated aerodrome procedure.
        /// </summary>
        public bool ShouldUseIsolatedAerodromeProcedure
        {
            get
            {
                if (FlightDataController?.FlightSpec == null)
                    return false;

                return FlightDataController.FlightSpec.ShouldUseIsolatedAerodromeProcedure;
            }
            set
            {
                if (FlightDataController?.FlightSpec == null)
                    return;

                FlightDataController.FlightSpec.ShouldUseIsolatedAerodromeProcedure = value;
            }
        }





        ///////////////////////////////////////////////////////////
        // PDP VERSION
        ///////////////////////////////////////////////////////////

        public bool PDPCalculationInProgress 
        {
            // Setting this property also re-queries the command, so the button stays disabled
            // while a calculation runs.
            get => m_PdpCalculationInProgress;
            set
            {
                m_PdpCalculationInProgress = value;
                RaisePropertyChanged(() => PDPCalculationInProgress);
                CalculatePDPPointCommand.RaiseCanExecuteChanged();
            }
            
        }

        public bool ShowPDPAlternateRoutes => m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.IsPDPPlanningFlight;

        public string PDPPointName
        {
            get
            {
                if (m_FlightDataController?.FlightSpec == null) 
                    return string.Empty;

                EFlightSpecification flightSpec = m_FlightDataController.FlightSpec;

                if (flightSpec.PDPPoint == null)
                    return string.Empty;

                return flightSpec.PDPPoint.Identifier;
            }
        }

        public string PDPErrorString
        {
            get
            {
                return m_PDPErrorString;
            }
            set
            {
                m_PDPErrorString = value;
                RaisePropertyChanged(() => PDPErrorString);
                RaisePropertyChanged(() => ShouldPDPErrorBeVisible);
            }
        }


        public bool HasPDPPointBeenFound => m_FlightDataController?.FlightSpec?.PDPPoint != null;
        public bool HasPDPPointCalculationBeenStarted { get; set; }

        /// <summary>
        /// Runs the calculation on a separate thread so the UI stays responsive. The started/ended
        /// notifications always come in pairs, because the ended call sits in the finally block.
        /// </summary>
        private void CalculatePDPPoint()
        {
            HasPDPPointCalculationBeenStarted = true;
            FlightDataController.RaisePDPPointCalculationStarted();

            Thread thread = new Thread(() =>
            {
                try
                {
                    // These properties are set from the worker thread, so their change
                    // notifications are raised off the UI thread.
                    PDPErrorString = string.Empty;
                    PDPCalculationInProgress = true;

                    // If the spec has gone, the flag is cleared here by hand; the finally block
                    // only raises the ended event.
                    if (FlightDataController == null || FlightDataController.FlightSpec == null)
                    {
                        PDPCalculationInProgress = false;
                        return;
                    }

                    EFlightSpecification flightSpec = FlightDataController.FlightSpec;

                    // Calculate
                    var calculator = new MPDPCalculator(FlightDataController, m_PDPRouteDataController);

                    PdpCalculationResult result = null;
                    // A spec with no PDP route, or only a direct one, gets a fresh calculation. An
                    // existing airway route is recalculated instead.
                    if (flightSpec.PDPRoute == null || flightSpec.PDPRoute.IsDirectRoute)
                        result = calculator.CalculatePDPPoint();
                    else
                        result = calculator.ReCalculatePDPPoint();

                    // Log
                    LatestPDPCalculationLog = calculator.PDPCalculationLog;


                    if (result.Status == PdpCalculationStatus.Success)
                    {
                        flightSpec.PDPPoint = result.PDPPoint;

                        // The route's flight level is only aligned when the PDP point lies on the
                        // PDP route's ATC route. Otherwise the route is left unchanged.
                        if (calculator.PDPRoute.ATCRoute.Contains(flightSpec.PDPPoint.Identifier))
                        {
                            // We need to make sure that the PDP route and PDP point share the same cruise flight level
                            calculator.PDPRoute.FlightLevel = flightSpec.PDPPoint.Flightlevel;
                            m_PDPRouteDataController.SetFlightlevel(calculator.PDPRoute.FlightLevel);
                            // The old routes are cleared first so the route rebuilt at the new
                            // flight level does not sit alongside them.
                            PDPModel.ClearRoutes(true);
                            m_PDPRouteDataController.CreatePDPRoute(calculator.PDPRoute);
                        }

                        // A successful result can still carry a warning text, which is shown and
                        // logged as well.
                        PDPErrorString = result.ErrorString;
                    }
                    else
                    {
                        // On failure the previous point is removed, so it is never shown against a
                        // failed calculation.
                        flightSpec.PDPPoint = null;
                        PDPErrorString = result.ErrorString;
                    }



                    if (!string.IsNullOrEmpty(PDPErrorString))
                    {
                        s_Log.Warning(PDPErrorString);
                    }

                    s_Log.Info(LatestPDPCalculationLog);
                    PDPCalculationInProgress = false;

                    // These notifications are marshalled to the dispatcher because the view reads
                    // these properties. The dispatcher helper must have been initialised before
                    // this runs.
                    DispatcherHelper.UIDispatcher.Invoke(() =>
                    {
                        RaisePropertyChanged(() => PDPPointName);
                        RaisePropertyChanged(() => HasPDPPointBeenFound);
                        RaisePropertyChanged(() => PDPErrorString);
                    });
                }
                catch (Exception AnyException)
                {
                    ASLogManager.Instance.GetLogger(GetType()).CriticalError("CalculatePDPPoint thread error", AnyException);
                    // The error is logged and the in-progress flag is cleared so the command can
                    // run again.
                    PDPCalculationInProgress = false;
                }
                finally
                {
                    // FlightDataController is read again here; if it became null, this line throws
                    // inside the finally block.
                    FlightDataController.RaisePDPPointCalculationEnded();
                }
            });

            thread.Start();
        }

        public bool ShouldPDPErrorBeVisible => !string.IsNullOrEmpty(PDPErrorString);


        
        public RelayCommand CalculatePDPPointCommand
        {
            get
            {
                if (m_CalculatePDPPointCommand == null)
                {
                    m_CalculatePDPPointCommand = new RelayCommand(CalculatePDPPoint, CalculatePDPPoint_CanExecute);
                }

                return m_CalculatePDPPointCommand;
            }
        }
        /// <summary>
        /// The command needs a PDP planning flight with a non-direct route, a flight log, and a
        /// chosen enroute alternate. It is also disabled while any calculation is running.
        /// </summary>
        private bool CalculatePDPPoint_CanExecute()
        {
            if (m_FlightDataController == null || 
                m_FlightDataController.FlightSpec == null || 
                m_FlightDataController.FlightLog == null ||
                !m_FlightDataController.FlightSpec.IsPDPPlanningFlight ||
                m_FlightDataController.FlightSpec.FlightRoute == null ||
                m_FlightDataController.FlightSpec.FlightRoute.IsDirectRoute)
            {
                return false;
            }

            if (m_FlightDataController.IsPerformingCalculation || PDPCalculationInProgress)
            {
                return false;
            }

            if (m_FlightDataController.FlightSpec.PDPEnrouteAlternateAirport == null)
                return false;

            return true;
        }


        
        /// <summary>
        /// Gets the airport selected in list command.
        /// </summary>
        /// <value>
        /// The airport selected in list command.
        /// </value>
        public RelayCommand<NewAirportDisplayItem> PDPAirportSelectedInListCommand
        {
            get
            {
                return m_PDPAirportSelectedInListCommand;
            }
        }

        /// <summary>
        /// Latest PDP Calculation log
        /// </summary>
        public string LatestPDPCalculationLog { get; private set; }


        /// <summary>
        /// Does the PDP airport selected in list.
        /// </summary>
        /// <param name="airportDisplayItem">The airport display item.</param>
        private void DoPDPAirportSelectedInList(NewAirportDisplayItem airportDisplayItem)
        {
            // The distance below is measured to the chosen PDP alternate, so nothing is shown
            // until one is set.
            if (airportDisplayItem == null || airportDisplayItem.Airport == null || FlightDataController == null || FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.PDPEnrouteAlternateAirport == null)
                return;

            // Extract airport
            var airport = airportDisplayItem.Airport;

            // Add items info airport info item.
            var item = new AirportVisualizationItem(airport) { 
                AdditionalDisplayInfo = string.Format("Distance to destination: {0}", airport.Position.CalcDistanceTo(FlightDataController.FlightSpec.PDPEnrouteAlternateAirport.Position, true)) 
            };

            FlightDataController.AddVisualizationAirportItem(item);
        }
    }
}
