/*
 * Holds the parts of the flight data controller that handle user override flags, route cost
 * comparisons, background PDF report generation and the informational warnings shown to the user.
 * Report generation follows one pattern: a Start or Update method spawns a lowest-priority thread,
 * which calls the document manager, stores the returned path in a property and then notifies
 * observers with that report's event. Each warning method keeps the Guid returned by
 * CInfoErrorController.SendMessage in a field. It removes any earlier notification before possibly
 * sending a new one and resets the field to Guid.Empty, so at most one notification of each kind
 * is shown. Checks such as the ERAALT and type-of-aircraft checks read FlightSpec and shared
 * controller fields to decide whether a warning is raised.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Controller.FlightDataController.ReducedContingencyFuel;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits.ASMass;
using CErrorController;
using ConfigurationUtilities;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using SelnoTix.Controller.DataController;
using SelnoTix.Domain.ASInterfaces;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IObserver, INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, INotifyPropertyChanged, IFlightDataController
    {      
        /// <summary>
        /// Recomputes ATCTypeOfFlight from the ATC remarks for the current flight specification,
        /// unless the user has set it by hand. A failure is logged and reported as an informational
        /// message rather than rethrown, so ATCTypeOfFlight keeps its previous value.
        /// </summary>
        private void UpdateTypeOfFlight()
        {
            if (HasUserOverriddenTypeOfFlight) return;

            try
            {
                 ATCTypeOfFlight = ATCRemarksManager.GetATCTypeOfFlight(this.FlightSpec);
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading ATC remarks", ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, ErrorStrings.WARN_ERROR_LOADING_ATC_REMARKS + " (" + ex.Message + ")", this.FlightSpec?.UniqueId);
            }
        }

        public bool HasUserChangedTypeOfAircraft
        {
            get;
            set;
        }

        public bool HasUserOverridenDefaultAircraftConfiguration { get; set; }


        /// <summary>
        /// Only a real change is applied. Turning the override off (true to false) clears the taxi
        /// FuelOut to null and sets TimeOut to 0 on the flight specification. Turning it on leaves
        /// the taxi specification untouched.
        /// </summary>
        public bool HasUserOverridenDefaultTaxiFuel
        {
            get
            {
                return m_HasUserOverridenDefaultTaxiFuel;
            }
            set
            {
                if (m_HasUserOverridenDefaultTaxiFuel != value)
                {
                    m_HasUserOverridenDefaultTaxiFuel = value;
                    if (!value)
                    {
                        FlightSpec.TaxiSpecification.FuelOut = null;
                        FlightSpec.TaxiSpecification.TimeOut = 0;
                    }
                }
            }
        }

        public bool HasUserOverridenDefaultERASetting { get; set; }

        /// <summary>
        /// ConsiderCalculation delegates to this object, so the state assigned here decides how a
        /// specification change is handled.
        /// </summary>
        public FlightDataControllerState State
        {
            set
            {
                m_State = value;
            }
            get
            {
                return m_State;
            }
        }

        /// <summary>
        /// Passes an empty specification-changed event to the current State, which decides whether
        /// to recalculate. ForceRecalculation, by contrast, always calculates.
        /// </summary>
        public void ConsiderCalculation()
        {
            State.HandleFlightSpecificationChanged(EventArgs.Empty);
        }

        /// <summary>
        /// Calculates unconditionally, bypassing State. A BuildLog performance entry is started
        /// first for the flight's Gufi.
        /// </summary>
        public void ForceRecalculation()
        {
            PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.BuildLog, "Perform force calculation of flight", "");
            PerformCalculation();
        }

        public bool ShowAllRouteTypes
        {
            get
            {
                return m_ShowAllRouteTypes;
            }
            set
            {
                m_ShowAllRouteTypes = value;
            }
        }

        /// <summary>
        /// Starts a cost comparison of the given routes and returns without waiting. Nothing
        /// happens for reclearance flights, a null sequence or an empty one. The sequence is
        /// materialized once into a list so it is enumerated only one time. A fresh Guid ties the
        /// in-progress event to the completion event that OnRouteCompareCompleted raises later.
        /// </summary>
        public void CompareRoutesAsync(IEnumerable<EFlightRoute> routes, bool isMainRoute)
        {
            var thisFlightSpec = FlightSpec;
            if (thisFlightSpec != null && thisFlightSpec.IsReclearenceFlight)
            {
                return; // no need for alternate calc for reclearance
            }

            if (routes == null) return;

            var routeList = routes.ToList();
            if (!routeList.Any())
            {
                return;
            }

            var comparisonGuid = Guid.NewGuid();
            RaiseRouteCompareInProgressEvent(comparisonGuid);

            // Main routes go to the route compare calculator and any other routes to the alternate
            // route calculator. Both report failures to OnRouteCompareException and completion to
            // OnRouteCompareCompleted.
            if (isMainRoute)
            {
                m_RouteCompareCalculator.CompareRoutes(thisFlightSpec, routeList, OnRouteCompareException, EFlightCalculationType.CompareRoute, OnRouteCompareCompleted, comparisonGuid);
            }
            else
            {
                m_AlternateRouteCalculator.CompareRoutes(thisFlightSpec, routeList, OnRouteCompareException, EFlightCalculationType.CompareRoute, OnRouteCompareCompleted, comparisonGuid);
            }
        }

        /// <summary>
        /// Completion callback handed to the calculators. It forwards the comparison Guid so
        /// listeners can match it with the earlier in-progress event.
        /// </summary>
        private void OnRouteCompareCompleted(Guid guid)
        {
            RaiseRouteCompareCompletedEvent(guid);
        }

        /// <summary>
        /// Calculation exceptions reach the user through the CalculationError event, with the
        /// exception as dialog data. Any other exception only produces an informational message
        /// saying route costs and times are unavailable. Both cases are logged as critical errors.
        /// </summary>
        private void OnRouteCompareException(Exception ex)
        {
            if (ex is ASFlightErrorCalculationException)
            {
                m_log.CriticalError("Calculation error during route comparison", ex);
                var eventArgs = new ShowDialogEventArgs {Data = ex};
                CalculationError(this, eventArgs);
            }
            else
            {
                m_log.CriticalError("Error during route cost comparison", ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, "An error occurred during route comparisons. Route costs and times will be unavailable", this.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Decides whether a flight log must go through NM validation. A missing log, parent
        /// specification, departure or destination yields false. When an address collection is
        /// found, the answer depends only on whether its text contains either of two fixed address
        /// markers. The FIR and airport checks below are reached only when no address collection
        /// exists at all.
        /// </summary>
        public bool IsFlightSubjectToNMValidation(EFlightLog flightLog)
        {
            if (flightLog == null || flightLog.Parrent == null) return false;

            var spec = flightLog.Parrent;
            if (spec.DepartureAirport == null || spec.DestinationAirport == null) return false;

            // User-specified addresses are used only when they form a non-empty
            // AFTNAddressesCollection. Otherwise, including when the cast gives null, the flight
            // log's own addresses are used.
            var aftnAdresses = flightLog.Parrent.UserSpecifiedAFTNAdresses as AFTNAddressesCollection;
            if (aftnAdresses == null || aftnAdresses.AllItems.Count == 0)
            {
                aftnAdresses = flightLog.AFTNAddresses;
            }
            
            if (aftnAdresses != null)
            {
                var address = aftnAdresses.ToString();

                if (address.Contains("EUCHZMFP") || address.Contains("EUCBZMFP")) return true;

                return false;
            }

            // Returns true as soon as any FIR in the list is accepted by IsEUROCONTROLFir.
            if (spec.FirList != null && spec.FirList.Any())
            {
                foreach (var fir in spec.FirList)
                {
                    if (fir.IsEUROCONTROLFir()) return true;
                }
            }

            // Departure and destination are always included, and a missing alternate is added as
            // an empty string. The list therefore always has four entries for
            // IsAnyEUROCONTROLAirport.
            var airportIdentifiers = new List<string>
            {
                spec.DepartureAirport.Identifier,
                spec.DestinationAirport.Identifier,
                (spec.ALT1 == null || string.IsNullOrEmpty(spec.ALT1.Identifier)) ? string.Empty : spec.ALT1.Identifier,
                (spec.ALT2 == null || string.IsNullOrEmpty(spec.ALT2.Identifier)) ? string.Empty : spec.ALT2.Identifier
            };


            if (airportIdentifiers.IsAnyEUROCONTROLAirport()) return true;

            return false;
        }


        public string RsChartsPDFPath { get; set; }

        /// <summary>
        /// Generates the RsCharts PDF on a new lowest-priority thread and returns at once. The
        /// thread name carries a fresh Guid, so concurrent runs get distinct names. The result
        /// arrives later through RsChartsPDFPath and the RsChartsPDFPathChanged notification.
        /// </summary>
        public void StartRsChartsGeneration()
        {
            var pdfGenerationThread = new Thread(GenerateRsCharts)
            {
                Name = "CFlightDataController.StartRsChartsGeneration" + System.Guid.NewGuid().ToString(),
                Priority = ThreadPriority.Lowest
            };
            pdfGenerationThread.Start(this);
        }

        /// <summary>
        /// Thread entry point; obj must be the CFlightDataController passed to Thread.Start. Only
        /// the flight log and user go to the document manager. A PDF generation failure is logged,
        /// wrapped in ASFlightDataControllerPDFException and sent as an exception notification, and
        /// the previous path stays unchanged.
        /// </summary>
        public void GenerateRsCharts(object obj)
        {
            var dController = (CFlightDataController)obj;

            try
            {
                    string result = m_documentMananger.GenerateRsChartsPdf(dController.FlightLog, dController.User);
                    // The path is stored before observers are notified, so listeners that react to
                    // the notification can read it.
                    RsChartsPDFPath = result;
                    NotifyObservers(RsChartsPDFPathChanged);
            }
            catch (ASFlightPDFGenerationException ex)
            {

                var flightDatacontrollerPDFException = new ASFlightDataControllerPDFException(ex);
                m_log.Warning("Exception during RsCharts PDF generation", ex);
                SendExceptionNotification(flightDatacontrollerPDFException);
            }
        }

        public string NOTAMSPDFPath { get; set; }

        /// <summary>
        /// Same threaded pattern as StartRsChartsGeneration, with the result published through
        /// NOTAMSPDFPath.
        /// </summary>
        public void StartNOTAMSGeneration()
        {
            var pdfGenerationThread = new Thread(GenerateNOTAMS)
            {
                Name = "CFlightDataController.StartNOTAMSGeneration" + System.Guid.NewGuid().ToString(),
                Priority = ThreadPriority.Lowest
            };
            pdfGenerationThread.Start(this);
        }

        /// <summary>
        /// Unlike the RsCharts report, the document manager also receives the flight specification
        /// here. Failures follow the same wrap, log and notify path, and NOTAMSPDFPath keeps its
        /// old value.
        /// </summary>
        public void GenerateNOTAMS(object obj)
        {
            var dController = (CFlightDataController)obj;

            try
            {
                string result = m_documentMananger.GenerateNOTAMSPdfPath(dController.FlightSpec, dController.FlightLog, dController.User);
                NOTAMSPDFPath = result;
                NotifyObservers(NOTAMSPDFPathChanged);
            }
            catch (ASFlightPDFGenerationException ex)
            {
                var flightDatacontrollerPDFException = new ASFlightDataControllerPDFException(ex);
                m_log.Warning("Exception during NOTAMS PDF generation", ex);
                SendExceptionNotification(flightDatacontrollerPDFException);
            }
        }

        public string WXPDFPath { get; set; }

        /// <summary>
        /// Same threaded pattern, with the result published through WXPDFPath and WXPDFPathChanged.
        /// </summary>
        public void StartWXGeneration()
        {
            var pdfGenerationThread = new Thread(GenerateWX)
            {
                Name = "CFlightDataController.StartWXGeneration" + System.Guid.NewGuid().ToString(),
                Priority = ThreadPriority.Lowest
            };
            pdfGenerationThread.Start(this);
        }

        /// <summary>
        /// Passes specification, log and user to the document manager. A PDF generation failure
        /// leaves WXPDFPath unchanged and is reported as an exception notification.
        /// </summary>
        public void GenerateWX(object obj)
        {
            var dController = (CFlightDataController)obj;
            
            try
            {
                    string result = m_documentMananger.GenerateWXPdfPath(dController.FlightSpec, dController.FlightLog, dController.User);
                    WXPDFPath = result;
                    NotifyObservers(WXPDFPathChanged);
            }
            catch (ASFlightPDFGenerationException ex)
            {

                var flightDatacontrollerPDFException = new ASFlightDataControllerPDFException(ex);
                m_log.Warning("Exception during WX PDF generation", ex);
                SendExceptionNotification(flightDatacontrollerPDFException);
            }
        }

        #region RWANalysis
        /// <summary>
        /// Exposes FlightSpec.RWATLR. The setter returns early when old and new are both null or
        /// are equal, so no transaction opens for a no-op. Otherwise the value is written inside an
        /// ASPropertyAutoTransaction named RWATLR and committed. Example: an old null with a new
        /// non-null value passes both checks and is written; an old non-null with a new null fails
        /// Equals and is written too.
        /// </summary>
        public string RWATLR { get { return FlightSpec.RWATLR; } set { if (FlightSpec.RWATLR == null && value == null) { return; } if (FlightSpec.RWATLR != null && FlightSpec.RWATLR.Equals(value)) { return; } using (var transaction = new ASPropertyAutoTransaction(this, "RWATLR")) { FlightSpec.RWATLR = value; transaction.Commit(); } } }

        public bool IsReadyForRWAReport { get { return m_IsReadyForRWAReport; } set { m_IsReadyForRWAReport = value; } }

        /// <summary>
        /// Backed by m_RWATLRisAvailable. A real change raises the flight log changed event, but
        /// only once a flight log exists. Setting the same value does nothing.
        /// </summary>
        public bool RWAUploadToCBAllowed
        {
            get { return m_RWATLRisAvailable; }
            set
            {
                if (m_RWATLRisAvailable != value)
                {
                    m_RWATLRisAvailable = value;

                    if (m_FlightLog != null)
                    {
                        RaiseFlightLogChangedEvent();
                    }
                }
            }
        }
        #endregion RWANalysis

        #region Enroute terrain analysis
        /// <summary>
        /// Same change-only pattern as RWAUploadToCBAllowed, backed by
        /// m_EnrouteTerrainAnalysisAvailable. The computed EnrouteTerrainAnalysisUploadToCBAllowed
        /// below does not read this field.
        /// </summary>
        public bool EnrouteTerrainAnalysisUploadToCBAllowedOld
        {
            get { return m_EnrouteTerrainAnalysisAvailable; }
            set
            {
                if (m_EnrouteTerrainAnalysisAvailable != value)
                {
                    m_EnrouteTerrainAnalysisAvailable = value;

                    if (m_FlightLog != null)
                    {
                        RaiseFlightLogChangedEvent();
                    }
                }
            }
        }
        /// <summary>
        /// Computed on each read from the user's configuration and the report. Upload is allowed
        /// when the terrain analysis feature is off, when the analysis state is NotRequired, or
        /// when report text exists. It is refused only when the feature is on, the state is
        /// anything else and the report is null or empty.
        /// </summary>
        public bool EnrouteTerrainAnalysisUploadToCBAllowed
        {
            get
            {
                var enrouteTerrainAnalysisEnabled = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.User).Features.PerformTerrainAnalysisCheckBool;

                if (!enrouteTerrainAnalysisEnabled)
                    return true;

                if (FlightSpec.EnrouteTerrainAnalysisReport.State.Equals(EnrouteTerrainAnalysisResultStateTypes.NotRequired))
                    return true;

                if (String.IsNullOrEmpty(FlightSpec.EnrouteTerrainAnalysisReport.Report))
                    return false;

                return true;
            }
        }

        /// <summary>
        /// Looks up the user's license on every call. A missing license or missing module set
        /// counts as not licensed.
        /// </summary>
        public bool IsGarneRixDriftdownLicenseEnabled()
        {
            IUserLicense license =ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(this.User, true);

            if (license == null || license.LicensedModules == null) return false;

            return license.LicensedModules.GarneRixDriftdown;
        }
        #endregion Enroute terrain analysis

        private IUserSettings UserSettings
        {
            get
            {
                return m_UserSettings;
            }
        }

        public string SingleEngineOpsPDFPath { get; set; }

        public void UpdateSingleEngineOpsReport()
        {
            var pdfGenerationThread = new Thread(GenerateSingleEngineOpsReport)
            {
                Name = "CFlightDataController.StartSingleEngineOpsGeneration" + Guid.NewGuid().ToString(),
                Priority = ThreadPriority.Lowest
            };
            pdfGenerationThread.Start(this);
        }

        public void GenerateSingleEngineOpsReport(object obj)
        {
            var dController = (CFlightDataController)obj;
            
            try
            {
                string result = m_documentMananger.GenerateSingleEngineOpsPdfPath(dController.FlightSpec, dController.FlightLog, dController.User);
                SingleEngineOpsPDFPath = result;
                NotifyObservers(SingleEngineOpsPDFPathChanged);

            }
            catch (ASFlightPDFGenerationException ex)
            {
                var flightDatacontrollerPDFException = new ASFlightDataControllerPDFException(ex);
                m_log.Warning("Exception during Single Engine Ops PDF generation", ex);
                SendExceptionNotification(flightDatacontrollerPDFException);
            }
            
            
        }

        public bool HasUserOverriddenReserveFuel { get; set; }

        public bool HasUserOverriddenHoldingFuel { get; set; }

        public bool HasUserOverriddenHoldingFuelMinuttes { get; set; }

        public bool HasUserOverriddenTypeOfFlight { get; set; }

        public bool HasUserOverriddenFuelRule { get; set; }

        /// <summary>
        /// Every assignment notifies observers with m_InitializeFlightlevelEvent, even when the
        /// value is unchanged.
        /// </summary>
        public bool HasInitialFlightLevelBeenSet
        {
            get { return _hasInitialFlightLevelBeenSet; }
            set
            {
                _hasInitialFlightLevelBeenSet = value;
                NotifyObservers(m_InitializeFlightlevelEvent);
            }
        }

        public string PPS8ProgramVersion
        {
            get { return m_pps8ProgramVersion; }
        }

        /// <summary>
        /// A flight log without main log content counts as valid, so no distance problem is
        /// reported before a log exists. Otherwise the flight log checks itself against FlightSpec.
        /// </summary>
        public bool IsFlightLogDestinationRouteDistanceValid()
        {
            if (FlightLog == null || FlightLog.MainLogContent == null || FlightLog.MainLogContent.MainLog == null)
            {
                return true;
            }

            return FlightLog.IsFlightLogDestinationRouteDistanceValid(FlightSpec);
        }

        /// <summary>
        /// Same no-log rule. The waypoint check receives only the reclearance flag of FlightSpec.
        /// </summary>
        public bool IsFlightLogDestinationWaypointDistancesValid()
        {
            if (FlightLog == null || FlightLog.MainLogContent == null || FlightLog.MainLogContent.MainLog == null)
            {
                return true;
            }

            return FlightLog.IsFlightLogDestinationWaypointDistancesValid(FlightSpec.IsReclearenceFlight);
        }

        /// <summary>
        /// Returns the stored m_FlightRouteOATValid; reading it does not rerun
        /// OATValidateFlightRoute.
        /// </summary>
        public bool IsFlightRouteOATValid { get { return m_FlightRouteOATValid; } }

        /// <summary>
        /// Clears any earlier OAT notification, then sends a new one while the stored OAT result is
        /// invalid.
        /// </summary>
        private void SetLimitOATWarning()
        {
            if (m_LastWarningMessageOATGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageOATGuid);
                m_LastWarningMessageOATGuid = Guid.Empty;
            }

            if (!IsFlightRouteOATValid)
            {
                var limitOAT = FlightSpec.Aircraft.Type.LimitOAT;
                // The format string places the aircraft name as {0} and the limit as {1}, matching
                // the argument order even though {1} appears first in the text.
                m_LastWarningMessageOATGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, string.Format("The OAT is equal to or below the Limit OAT '{1}' for aircraft {0}", FlightSpec.Aircraft.Name, limitOAT), this.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Returns false when any waypoint from the -TOC- waypoint through the -TOD- waypoint has a
        /// temperature at or below the aircraft type's LimitOAT. A LimitOAT of 0, no aircraft or no
        /// waypoints means no check and true. Waypoints before -TOC- are ignored, and without a
        /// -TOC- waypoint nothing is checked. Example: LimitOAT -40 and a waypoint temperature of
        /// "-45" gives -40 &gt;= -45, so the waypoint is logged and false is returned.
        /// </summary>
        internal bool OATValidateFlightRoute(EFlightSpecification flightSpec)
        {
            bool valid = true;

            if (flightSpec?.Aircraft != null && flightSpec.Aircraft.Type.LimitOAT != 0)
            {
                if (flightSpec.FlightRoute?.RouteWaypoints != null && flightSpec.FlightRoute.RouteWaypoints.Any())
                {
                    var LimitOAT = flightSpec.Aircraft.Type.LimitOAT;
                    short currentOAT = 0;
                    bool validate = false;

                    foreach (var waypoint in flightSpec.FlightRoute.RouteWaypoints)
                    {
                        if (waypoint.WaypointId == "-TOC-")
                        {
                            validate = true; // Start OAT checks.
                        }

                        if (validate)
                        {
                            try
                            {

                                // Temperatures that do not parse as a 16-bit integer are skipped
                                // rather than treated as violations.
                                if (Int16.TryParse(waypoint.Temperature, out currentOAT))
                                {
                                    if (LimitOAT >= currentOAT)
                                    {
                                        m_log.WarningFormat("Waypoint: '{0} {1}' - OAT {2} under limit value {3}!",
                                            (String.IsNullOrEmpty(waypoint.WaypointId)) ? "Id?" : waypoint.WaypointId,
                                            (String.IsNullOrEmpty(waypoint.WaypointName)) ? "Name?" : waypoint.WaypointName,
                                            currentOAT, LimitOAT);
                                        valid = false;
                                        // The first violation ends the scan, so later waypoints
                                        // are not examined.
                                        break;
                                    }
                                }

                            }
                            catch (Exception)
                            {
                                // An exception while checking one waypoint leaves the result
                                // valid, and the scan goes on with the next waypoint.
                                valid = true;
                            }

                            // The -TOD- waypoint itself is checked before the scan stops.
                            if (waypoint.WaypointId == "-TOD-")
                            {
                                break;
                            }
                        }
                    }
                }
            }

            return valid;
        }

        /// <summary>
        /// Removes the previous no-ERA notification, then sends a new one only when IsERAALTValid
        /// reports a problem.
        /// </summary>
        private void SetERAALTWarning()
        {
            SetNoERAALTWarning();

            if (!IsERAALTValid())
            {
                m_LastWarningMessageNoERAGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, "No ERA airport in ERAALT fullfilling the criteria", this.FlightSpec?.UniqueId);
            }
        }

        private void SetNoERAALTWarning()
        {
            if (m_LastWarningMessageNoERAGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageNoERAGuid);
                m_LastWarningMessageNoERAGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Asks EnRouteAlternateManager only when all of these hold: ERA alternates are available,
        /// both airports and a route exist, the flight is neither reduced contingency fuel nor an
        /// ERA flight, and the user has not overridden the ERA setting. In any other case it
        /// returns true. A status above zero from IsEnRouteAlternateValid means invalid.
        /// </summary>
        private bool IsERAALTValid()
        {
            bool flag = true;
            
            if (m_EnRouteAlternatesAvailable && FlightSpec.DepartureAirport != null && FlightSpec.DestinationAirport != null && FlightSpec.HasRoute && !FlightSpec.IsReducedContingencyFuel && !HasUserOverridenDefaultERASetting && !FlightSpec.IsERAFlight)
            {
                var erahandler = new ERAHandler(FlightSpec, null);
                var erastatus = this.EnRouteAlternateManager.IsEnRouteAlternateValid(FlightSpec, erahandler);
                if (erastatus > 0)
                {
                    flag = false;
                }
            }
            return flag;
        }

        /// <summary>
        /// Recalculates the en-route alternates when ERA alternates are available and departure,
        /// destination and route exist. Reduced contingency fuel flights qualify only when their
        /// RcfSettings mark them as RCF ERA flights. A user override of the ERA setting blocks
        /// recalculation unless forceRecalculate is true.
        /// </summary>
        public void UpdateERAALT(bool forceRecalculate = false)
        {
            if (m_EnRouteAlternatesAvailable && FlightSpec.DepartureAirport != null && FlightSpec.DestinationAirport != null && FlightSpec.HasRoute)
            {
                if (!FlightSpec.IsReducedContingencyFuel || (FlightSpec.IsReducedContingencyFuel && FlightSpec.RcfSettings != null && FlightSpec.RcfSettings.IsRCFERAFlight))
                {
                    if (forceRecalculate || !HasUserOverridenDefaultERASetting)
                    {
                        var erahandler = new ERAHandler(FlightSpec, null);
                        this.EnRouteAlternateManager.Recalculate(this.FlightSpec, erahandler);
                    }
                }
            }
        }

        /// <summary>
        /// Clears any earlier NAV notification, then takes the most recent valid NAV data set for
        /// DepartureTime. It warns when DepartureTime falls outside that set's ValidFrom to ValidTo
        /// range, where both ends count as inside. For example, a departure after ValidTo produces
        /// a message naming that set's period, and the message says this data will still be used.
        /// </summary>
        private void CheckNAVValidity()
        {
            if (m_LastWarningMessageNAVValidity != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageNAVValidity);
                m_LastWarningMessageNAVValidity = Guid.Empty;
            }

            var navdata = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DepartureTime, false);
            if (!(navdata.ValidTo >= DepartureTime && navdata.ValidFrom <= DepartureTime))
            {
                var validNavData = navdata.ValidFrom.ToString("yyyy-MM-dd") + " to " + navdata.ValidTo.ToString("yyyy-MM-dd");
                m_LastWarningMessageNAVValidity = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, string.Format("Flightplanning outside valid NAV cycle period. Most recent NAV data ({0}) will be used", validNavData), this.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Removes the take-off limit notification if one is shown. TOWLimitWarning_Enabled is not
        /// changed here.
        /// </summary>
        public void ResetTOWLimitWarning()
        {
            if (m_LastWarningMessageTOWLimitGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageTOWLimitGuid);
                m_LastWarningMessageTOWLimitGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Set by ShouldUpdateLandingMassLimit, which makes it true only when that call raised the
        /// take-off limit warning.
        /// </summary>
        public bool TOWLimitWarning_Enabled { get; set; }
        
        /// <summary>
        /// Replaces any shown take-off limit notification with a new one carrying a fixed message.
        /// </summary>
        public void SetTOWLimitWarning()
        {
            if (m_LastWarningMessageTOWLimitGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageTOWLimitGuid);
                m_LastWarningMessageTOWLimitGuid = Guid.Empty;
            }

            var message = "Runway Analysis for alternate airport have calculated a reduction in max allowed landing mass which can have impact on the primary city - pair.\nConsider to reduce the T / O for this flight.";

            m_LastWarningMessageTOWLimitGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, message, this.FlightSpec?.UniqueId);
        }

        /// <summary>
        /// Compares the controller's LandingMassLimit with a landing limit calculated for alternate
        /// "ALT1" or "ALT2"; any other type returns false. The test passes when LandingMassLimit is
        /// at least the calculated limit plus that alternate's fuel and the calculated limit is
        /// positive. Then positive alternate fuel raises the take-off limit warning and returns
        /// false, while zero or negative fuel returns true. Example: limit 60000, calculated 55000
        /// and alternate fuel 3000 give 60000 &gt;= 58000, so the warning is shown and false is
        /// returned.
        /// </summary>
        public bool ShouldUpdateLandingMassLimit(string type, ASMass CalculatedLandingLimit)
        {
            bool flag = false;

            // Alternate fuel is converted to the aircraft's mass unit only for the sign test. The
            // mass comparison itself uses ASMass values directly.
            var acmassunit = getACMassUnit();
            if (type.Equals("ALT1"))
            {
                // Each branch first clears the previous warning and the enabled flag, so the flag
                // ends up true only when this call raised the warning.
                ResetTOWLimitWarning();
                double alt1 = AircraftAlternate1Fuel.In(acmassunit);
                TOWLimitWarning_Enabled = false;

                if (LandingMassLimit >= CalculatedLandingLimit + AircraftAlternate1Fuel && CalculatedLandingLimit.BaseValue > 0 && !TOWLimitWarning_Enabled)
                {
                    if (alt1 > 0)
                    {
                        SetTOWLimitWarning();
                        TOWLimitWarning_Enabled = true;
                    }
                    else
                    {
                        flag = true;
                    }
                }
            }
            if (type.Equals("ALT2"))
            {
                ResetTOWLimitWarning();
                double alt2 = AircraftAlternate2Fuel.In(acmassunit);
                TOWLimitWarning_Enabled = false;

                if (LandingMassLimit >= CalculatedLandingLimit + AircraftAlternate2Fuel && CalculatedLandingLimit.BaseValue > 0 && !TOWLimitWarning_Enabled)
                {
                    if (alt2 > 0)
                    {
                        SetTOWLimitWarning();
                        TOWLimitWarning_Enabled = true;
                    }
                    else
                    {
                        flag = true;
                    }
                }
            }

            return flag;
        }

        /// <summary>
        /// Clears the previous type-of-aircraft notification. It then warns only when
        /// TypeOfAircraftChanged is true and both the new aircraft and the previous aircraft state
        /// are known, showing empty type strings as ???.
        /// </summary>
        private void SetTypeOfAircraftChangedWarning(Domain.Aircraft.EAircraft aircraft)
        {
            ResetTypeOfAircraftChangedWarning();

            if (TypeOfAircraftChanged(aircraft) && aircraft != null && m_PreviousAircraftState != null && m_PreviousAircraftState.Aircraft != null)
            {
                var currentTOA = aircraft.ATCInfo.TypeOfAircraft;
                var oldTOA = m_PreviousAircraftState.Aircraft.ATCInfo.TypeOfAircraft;

                m_LastWarningMessageTypeOfAircraftChangedGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Inform, string.Format("'Type of Aircraft' has been changed from {0} to {1}. PPS will use default data for this type.\nPlease verify entries before uploading flight.", string.IsNullOrEmpty(oldTOA) ? "???" : oldTOA, string.IsNullOrEmpty(currentTOA) ? "???" : currentTOA), this.FlightSpec?.UniqueId);
            }
        }

        private void ResetTypeOfAircraftChangedWarning()
        {
            if (m_LastWarningMessageTypeOfAircraftChangedGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageTypeOfAircraftChangedGuid);
                m_LastWarningMessageTypeOfAircraftChangedGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Treats the type as changed by default. It counts as unchanged when both type-of-aircraft
        /// strings are non-null and equal after upper-casing, so "abc" against "ABC" is unchanged.
        /// It also counts as unchanged when a new aircraft is given and no previous state exists. A
        /// null aircraft, a previous state without an aircraft, or a null type string on either
        /// side counts as changed.
        /// </summary>
        public bool TypeOfAircraftChanged(Domain.Aircraft.EAircraft aircraft)
        {
            var flag = true;

            if (aircraft != null && m_PreviousAircraftState != null && m_PreviousAircraftState.Aircraft != null)
            {
                var currentTOA = aircraft.ATCInfo.TypeOfAircraft;
                var oldTOA = m_PreviousAircraftState.Aircraft.ATCInfo.TypeOfAircraft;

                if (currentTOA != null && oldTOA != null && currentTOA.ToUpper().Equals(oldTOA.ToUpper()))
                {
                    flag = false;
                }

            }

            if(aircraft != null && m_PreviousAircraftState == null)
            {
                flag = false;
            }

            return flag;
        }

    }
}
