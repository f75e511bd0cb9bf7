/*
 * Presents an ATC flight plan sheet by reading aircraft, flight specification and flight log data
 * through a CFlightDataController and turning it into display strings, flags and a key/value
 * dictionary used to generate a PDF. The controller pushes notifications into Update, which
 * refreshes bound properties, tidies item 18 fields and either shows a finished PDF or starts a
 * queued rerun. RefreshPreview and Update share two flags under one lock, so that at most one
 * generation runs at a time and requests that arrive meanwhile collapse into a single rerun. The
 * constructor subscribes to the controller and to its ATC sheet exceptions, and OnClose
 * unsubscribes and clears the controller reference.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.UIInfrastructure.ViewModels;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Data;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;

using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Acts as an observer of the controller, supplies the ATC PDF preview, and answers guide
    /// queries with accept-everything stubs.
    /// </summary>
    public class ATCInfoViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel, IPreviewEnabledViewModel
    {
        /// <summary>
        /// Raised by the AutoRefreshPDF setter on every assignment, including one that leaves the
        /// value unchanged.
        /// </summary>
        public event EventHandler AutoGeneratePDFStateChanged;

        /// <summary>
        /// Written only by UpdateSelectedFlightRules and read by SelectedFlightRules; it keeps its
        /// previous value when the given rules match none of the four known classes.
        /// </summary>
        private FlightRulesType m_FlightRuleType;
        private bool m_IsEditableATCInfoExpanded;
        /// <summary>
        /// True from the start of a PDF generation until Update sees ATCPDFPathChanged without a
        /// queued rerun, or until HandleATCPDFGenerationException clears it.
        /// </summary>
        private bool m_IsGeneratingPdf;
        /// <summary>
        /// Guards m_IsGeneratingPdf and m_ShouldRestartPdfGeneration in RefreshPreview and in the
        /// ATCPDFPathChanged branch of Update.
        /// </summary>
        private readonly object m_PDFLock = new object();
        /// <summary>
        /// Set when RefreshPreview is called while a generation is running; the next
        /// ATCPDFPathChanged then starts one more generation instead of showing the stale PDF.
        /// </summary>
        private bool m_ShouldRestartPdfGeneration;
        /// <summary>
        /// Created lazily by PreviewItem and reused afterwards.
        /// </summary>
        private ASPreviewItem m_ATCPreviewItem;
        private bool m_AutoRefreshPDF;
        /// <summary>
        /// Copied into the preview item when PreviewItem is first read, and passed to the viewer as
        /// its title.
        /// </summary>
        protected string m_Header = "???";
        /// <summary>
        /// The departure and destination airports seen at the last FlightSpecificationChangedEvent,
        /// kept so that Update can tell when either airport has changed.
        /// </summary>
        private IAirport m_DepartureAirport;
        private IAirport m_DestinationAirport;
        #region Properties

        private CFlightDataController m_FlightDataController;

        #region Constructors

        /// <summary>
        /// The order matters: m_Header must be set before PreviewItem is first read, because that
        /// first read creates the preview item with the current header.
        /// </summary>
        public ATCInfoViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;
            m_Header = "ATC Sheet";

            //Subscribe to controller events
            m_FlightDataController.Subscribe(this);

            // Generation failures of the ATC sheet arrive at HandleATCPDFGenerationException
            // instead of at Update.
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerATCSheetException>(HandleATCPDFGenerationException);

            // This first access creates the preview item with the header "ATC Sheet" and flags
            // that it has data to render.
            PreviewItem.SignalNewDataAvailable();
        }

        /// <summary>
        /// True once the specification has a route; Update re-raises this after each flight
        /// specification change.
        /// </summary>
        public bool CanEnableEET
        {
            get
            {
                return FlightSpec.FlightRoute != null;
            }
        }

        /// <summary>
        /// Reads false when there is no specification; assignments made then are dropped.
        /// </summary>
        public bool IncludeEETInATCRemarks
        {
            get
            {
                return FlightSpec != null && FlightSpec.IncludeEETInATCRemarks;
            }
            set
            {
                if (FlightSpec == null)
                {
                    return;
                }

                // Records on the controller that the user set this value, then stores it on the
                // specification.
                m_FlightDataController.HasUserOverridenEETInATCRemarks = true;

                FlightSpec.IncludeEETInATCRemarks = value;

                // ATCOtherInfo is re-raised so that views bound to the item 18 text read it again.
                RaisePropertyChanged(() => ATCOtherInfo);
            }
        }

        /// <summary>
        /// Clears both generation flags so that the next RefreshPreview starts a fresh run instead
        /// of only queueing one, warns the user, and turns auto refresh off, which also raises
        /// AutoGeneratePDFStateChanged.
        /// </summary>
        public void HandleATCPDFGenerationException( ASException ex )
        {
            PreviewItem.SignalDataNotAvailable();

            m_IsGeneratingPdf = false;
            m_ShouldRestartPdfGeneration = false;

            CInfoErrorController.Instance.SendMessage( CInfoErrorController.ErrorLevel.eWarningMessage, ErrorStrings.WARN_ATC_GENERATION_FAILURE ,m_FlightDataController?.FlightSpec?.UniqueId );

            AutoRefreshPDF = false;
        }

        /// <summary>
        /// Overridden ASViewModelBase on close method.
        /// </summary>
        public override void OnClose()
        {
            // Calling this twice is harmless, because the null-conditional call skips the
            // unsubscribe once the reference is null.
            base.OnClose();
            //Unsubscribe events
            m_FlightDataController?.Unsubscribe(this);
            m_FlightDataController = null;
        }

        /// <summary>
        /// Serializes the data of the ATC Info sheet into a dictionary
        /// </summary>
        /// <returns>the serialized data</returns>
        public Dictionary<string, string> GenerateATCParameteres()
        {
            // Both branches add the same 35 keys, so the consumer always receives a complete set;
            // each key is added exactly once, since Dictionary.Add throws on a duplicate key.
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            // Without an aircraft, every field is sent as an empty string, and none of the getters
            // below are called.
            if (m_FlightDataController.Aircraft != null)
            {
                parameters.Add("FlightLogID", FLTNumber);
                parameters.Add("sDepAPT", DepartureAirportICAOCode);
                parameters.Add("sDestAPT", DestinationAirportICAOCode);
                parameters.Add("sSTD", DepartureTime);
                parameters.Add("CurAlternApt", ALT1ICAOCode);
                parameters.Add("sTOA", AircraftICAOId);
                parameters.Add("sATCID", ATCCallsign);
                parameters.Add("sATCRule", AircraftFlightRules);
                parameters.Add("sATCType", AircraftTypeOfFlight.ToString());
                // NumberOfAircrafts never yields less than the spec value and falls back to 1, and
                // the invariant culture keeps the digits free of culture-specific formatting.
                parameters.Add("sATCNum", NumberOfAircrafts.ToString(CultureInfo.InvariantCulture));
                parameters.Add("sATCWake", AircraftWakeTurbulenceCategory);
                parameters.Add("sATCEqui", AircraftEquipment);
                parameters.Add("sATCSSR", AircraftSSR);
                parameters.Add("sATCDep", DepartureAirportICAOCode);
                parameters.Add("sATCTime", DepartureTime);
                parameters.Add("sATCSpeed", AircraftCruiseSpeed);
                // Starts from Flightlevel, which honours a forced filing unit, but is replaced by
                // the rules' default formatting whenever the log has an ATC level and the spec has
                // rules.
                string flightLevel = Flightlevel;
                if ( m_FlightDataController.FlightLog != null && m_FlightDataController.FlightLog.ATCFlightLevel != null && FlightSpec?.FlightRules != null)
                {
                    flightLevel = FlightSpec.FlightRules.FormatFlightLevel(m_FlightDataController.FlightLog.ATCFlightLevel);
                }
                parameters.Add("sATCFL", flightLevel);
                // The local name hides the property of the same name: the property is read once
                // here, and then the flight rules reformat it only when a flight log exists.
                string ATCRoute = this.ATCRoute;
                if( m_FlightDataController.FlightLog != null && FlightSpec?.FlightRules != null )
                {
                    ATCRoute = FlightSpec.FlightRules.FormatATCRoute(ATCRoute);
                }
                if(!string.IsNullOrEmpty(ATCRoute))
                {
                    // Line breaks become spaces, and one Replace pass halves each run of spaces
                    // without collapsing it: four spaces become two, and two become one.
                    ATCRoute = ATCRoute.Replace(Environment.NewLine, " ");
                    ATCRoute = ATCRoute.Replace("  ", " ");
                }
                parameters.Add("sATCRoute", ATCRoute);
                parameters.Add("sATCDest", DestinationAirportICAOCode);
                parameters.Add("sATCEET", RouteTime);
                parameters.Add("sATCAlt1", ALT1ICAOCode);
                parameters.Add("sATCAlt2", ALT2ICAOCode);
                parameters.Add("sATCInfo", ATCOtherInfo);

                parameters.Add("sATCPers", PersonsOnBoard);
                parameters.Add("sATCRadi", ATCEmergencyRadio);
                parameters.Add("sATCSurv", ATCSurvivalEquipment);
                parameters.Add("sATCJack", ATCJackets);
                parameters.Add("sATCDing", ATCDinghiesNumber);
                parameters.Add("sATCCap", ATCDinghiesCapacity);
                // With a flight log, the endurance is formatted as "hhmm", so a span of 4 h 35 min
                // gives "0435"; without a log, the spec's stored endurance string is passed
                // through as it is.
                parameters.Add("sATCEndu", m_FlightDataController.FlightLog != null ? m_FlightDataController.FlightLog.ATCEndurance.AsTimeSpan().ToString("hhmm") : m_FlightDataController.FlightSpec.ATCEndurance);
                // The dinghy cover flag is sent as "C" or as an empty string.
                parameters.Add("sATCCover", ATCDinghiesCover ? "C" : "");
                parameters.Add("sATCColo", ATCDinghiesColor);
                parameters.Add("sATCAcco", ATCAircraftColor);
                parameters.Add("sATCRem", ATCRemarks);
                parameters.Add("sATCPIC", PIC);
            }
            else
            {
                // Same key set as above, with the endurance key placed at a different position;
                // key order has no meaning in a Dictionary.
                parameters.Add("FlightLogID", "");
                parameters.Add("sDepAPT", "");
                parameters.Add("sDestAPT", "");
                parameters.Add("sSTD", "");
                parameters.Add("CurAlternApt", "");
                parameters.Add("sTOA", "");
                parameters.Add("sATCID", "");
                parameters.Add("sATCRule", "");
                parameters.Add("sATCType", "");
                parameters.Add("sATCNum", "");
                parameters.Add("sATCWake", "");
                parameters.Add("sATCEqui", "");
                parameters.Add("sATCSSR", "");
                parameters.Add("sATCDep", "");
                parameters.Add("sATCTime", "");
                parameters.Add("sATCSpeed", "");
                parameters.Add("sATCFL", "");
                parameters.Add("sATCRoute", "");
                parameters.Add("sATCDest", "");
                parameters.Add("sATCEET", "");
                parameters.Add("sATCAlt1", "");
                parameters.Add("sATCAlt2", "");
                parameters.Add("sATCInfo", "");
                parameters.Add("sATCEndu", "");
                parameters.Add("sATCPers", "");
                parameters.Add("sATCRadi", "");
                parameters.Add("sATCSurv", "");
                parameters.Add("sATCJack", "");
                parameters.Add("sATCDing", "");
                parameters.Add("sATCCap", "");
                parameters.Add("sATCCover", "");
                parameters.Add("sATCColo", "");
                parameters.Add("sATCAcco", "");
                parameters.Add("sATCRem", "");
                parameters.Add("sATCPIC", "");
            }

            return parameters;
        }
        #endregion

        #region ATC data

        /// <summary>
        /// Lists every available type of flight as the choices for AircraftTypeOfFlight.
        /// </summary>
        public IEnumerable<IEATCTypeOfFlight> TypesOfFlight => Domain.Aircraft.EATCTypeOfFlight.GetAllTypes();

        /// <summary>
        /// Passes straight through to the controller and raises no change notification.
        /// </summary>
        public string FLTNumber
        {
            get
            {
                return m_FlightDataController.FLTNumber;
            }
            set
            {
                m_FlightDataController.FLTNumber = value;
            }
        }

        public string ATCCallsign
        {
            get
            {
                return m_FlightDataController.ATCCallsign;
            }
        }

        public EAircraft Aircraft
        {
            get
            {
                return m_FlightDataController.Aircraft;
            }
        }

        /// <summary>
        /// Null-conditional, so this returns null after OnClose or when the controller has no
        /// specification.
        /// </summary>
        public EFlightSpecification FlightSpec => m_FlightDataController?.FlightSpec;

        /// <summary>
        /// The short name of the spec's flight rules; RaiseATCOtherInfoChanged re-raises it for
        /// callers that change the rules.
        /// </summary>
        public string AircraftFlightRules
        {
            get
            {
                return m_FlightDataController.FlightSpec.FlightRules.ShortName;
            }
        }

        public IEATCTypeOfFlight AircraftTypeOfFlight
        {
            get
            {
                return m_FlightDataController.ATCTypeOfFlight;
            }
            // Marks the type of flight as set by the user on the controller before notifying the
            // view.
            set
            {
                m_FlightDataController.ATCTypeOfFlight = value;
                m_FlightDataController.HasUserOverriddenTypeOfFlight = true;
                RaisePropertyChanged(() => AircraftTypeOfFlight);
            }
        }

        /// <summary>
        /// A missing spec or a count of 0 both read as 1, for example 0 → 1 and 3 → 3.
        /// </summary>
        public int NumberOfAircrafts
        {
            get
            {
                if( FlightSpec == null || FlightSpec.NumberOfAircrafts == 0 )
                {
                    return 1;
                }

                return FlightSpec.NumberOfAircrafts;
            }
            // Writes to the spec without raising a notification.
            set
            {
                FlightSpec.NumberOfAircrafts = value;
            }
        }

        /// <summary>
        /// Together with the three getters below, this returns an empty string when no aircraft is
        /// loaded, so the form fields stay blank instead of failing.
        /// </summary>
        public string AircraftICAOId
        {
            get
            {
                if (Aircraft == null)
                {
                    return "";
                }
                return Aircraft.Type.ICAOId;
            }
        }

        public string AircraftWakeTurbulenceCategory
        {
            get
            {
                if(Aircraft==null )
                {
                    return "";
                }
                return Aircraft.ATCInfo.WakeTurbulenceCategory;
            }
        }

        public string AircraftEquipment
        {
            get
            {
                if (Aircraft == null)
                {
                    return "";
                }
                return Aircraft.ATCInfo.Equipment;
            }
        }

        public string AircraftSSR
        {
            get
            {
                if (Aircraft == null)
                {
                    return "";
                }
                return Aircraft.ATCInfo.SSR;
            }
        }

        /// <summary>
        /// Always the real identifier of the controller's departure airport, or empty when the spec
        /// or the airport is missing; DepartureAirportICAOCode is the value that goes on the form.
        /// </summary>
        public string FlightSpecDepartureAirportICAOCode {
            get
            {
                if ( m_FlightDataController.FlightSpec == null || m_FlightDataController.DepartureAirport == null )
                {
                    return "";
                }
                return m_FlightDataController.DepartureAirport.Identifier;
            }
        }

        public string DepartureAirportICAOCode
        {
            get
            {
                // When the spec asks for ZZZZ, the form shows that designator, while
                // FlightSpecDepartureAirportICAOCode still exposes the real identifier.
                if ( ShouldZZZZBeUsedAsDepartureAirportDesignator )
                {
                    return "ZZZZ";
                }
                return FlightSpecDepartureAirportICAOCode;
            }
        }

        /// <summary>
        /// Destination counterpart of FlightSpecDepartureAirportICAOCode: empty when the spec or
        /// the airport is missing.
        /// </summary>
        public string FlightSpecDestinationAirportICAOCode {
            get
            {
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.DestinationAirport == null)
                {
                    return "";
                }
                return  m_FlightDataController.DestinationAirport.Identifier;
            }
        }

        /// <summary>
        /// Shows "ZZZZ" when the destination flag is set, and otherwise the real identifier.
        /// </summary>
        public string DestinationAirportICAOCode {
            get
            {
                if ( ShouldZZZZBeUsedAsDestinationAirportDesignator )
                {
                    return "ZZZZ";
                }
                return FlightSpecDestinationAirportICAOCode;
            }
        }

        /// <summary>
        /// The alternate identifiers are empty when the spec or the alternate airport is missing.
        /// </summary>
        public string ALT1ICAOCode
        {
            get
            {
                if(m_FlightDataController.FlightSpec == null || m_FlightDataController.ALT1 == null)
                {
                    return "";
                }
                return m_FlightDataController.ALT1.Identifier;
            }
        }

        public string ALT2ICAOCode
        {
            get
            {
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.ALT2 == null)
                {
                    return "";
                }
                return m_FlightDataController.ALT2.Identifier;
            }
        }

        /// <summary>
        /// DateTime.MinValue counts as "no departure time", giving an empty string; otherwise the
        /// 24-hour format turns 14:05 into "1405", and the two getters below return "14" and "05".
        /// </summary>
        public string DepartureTime {
            get
            {
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.DepartureTime == DateTime.MinValue )
                { 
                    return "";
                }
                return m_FlightDataController.DepartureTime.ToString("HHmm"); 
            }
        }

        public string DepartureTimeHours
        {
            get
            {
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.DepartureTime == DateTime.MinValue)
                {
                    return "";
                }
                return m_FlightDataController.DepartureTime.ToString("HH"); 
            }
        }

        public string DepartureTimeMinutes {
            get
            {
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.DepartureTime == DateTime.MinValue)
                {
                    return "";
                }
                return m_FlightDataController.DepartureTime.ToString("mm"); 
            }
        }

        /// <summary>
        /// Empty unless the aircraft, the spec and the log all exist; the log's ATC speed is then
        /// formatted by the flight rules.
        /// </summary>
        public string AircraftCruiseSpeed
        {
            get
            {
                if(m_FlightDataController.Aircraft == null || m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightLog == null )
                {
                    return "";
                }
                return m_FlightDataController.FlightSpec.FlightRules.FormatSpeed(  m_FlightDataController.FlightLog.ATCSpeed );
            }
        }

        /// <summary>
        /// Returns a string representation of the flightlevel that is just the level preferrably with the prefix of the measurement type.
        /// </summary>
        public string Flightlevel
        {
            get
            {
                // Because && binds tighter than ||, the result is empty when the log or spec is
                // missing, or when the level is missing and the rules' short name is not "Z"; with
                // rules "Z" and no level, the null level falls through to FormatFlightLevel.
                if (m_FlightDataController.FlightLog == null || m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightLog.ATCFlightLevel == null && !m_FlightDataController.FlightSpec.FlightRules.ShortName.Equals("Z"))
                    return string.Empty;

                // With a forced filing unit, ConvertTo is called on the log's level object, to
                // meters for FLM and to feet for any other unit, and the level is then formatted
                // with that unit.
                if(m_FlightDataController.FlightSpec.ForceFilingFlightLevelUnit && m_FlightDataController.FlightLog.ATCFlightLevel != null )
                {
                    if(m_FlightDataController.FlightSpec.FilingFlightLevelUnit == FilingFlightLevelUnit.FLM)
                    {
                        m_FlightDataController.FlightLog.ATCFlightLevel.ConvertTo(new Meter());
                    }
                    else
                    {
                        m_FlightDataController.FlightLog.ATCFlightLevel.ConvertTo( new Feet());
                    }
                    return m_FlightDataController.FlightSpec.FlightRules.FormatFlightLevel(m_FlightDataController.FlightLog.ATCFlightLevel, m_FlightDataController.FlightSpec.FilingFlightLevelUnit);
                }

                // Without a forced unit, or without a level, the rules format the level in their
                // own default way.
                return m_FlightDataController.FlightSpec.FlightRules.FormatFlightLevel(m_FlightDataController.FlightLog.ATCFlightLevel);
            }
        }

        public string ATCRoute
        {
            get
            {
                string route = string.Empty;

                // The log's calculated route is preferred when it is non-empty and the spec is not
                // set to file its specified routing; otherwise the route is built from the
                // selected route, or is empty when none is selected.
                if (m_FlightDataController.FlightLog != null && !string.IsNullOrEmpty(m_FlightDataController.FlightLog.CalculatedATCRoute) && !FlightSpec.UseSpecifiedATCRoutingForFiling)
                {
                    route = m_FlightDataController.FlightLog.CalculatedATCRoute;
                }
                else
                {
                    if (m_FlightDataController.SelectedRoute == null)
                        return "";

                    route = FlightSpec.GetATCRoute(m_FlightDataController.SelectedRoute, FlightSpec.UseSpecifiedATCRoutingForFiling);
                }

                return route;
            }
        }
        /// <summary>
        /// Maps the runtime class of the rules to the enum; any other class keeps the previous
        /// value, but the change notification is raised in every case.
        /// </summary>
        public void UpdateSelectedFlightRules( IEFlightRules flightRules )
        {
            if( flightRules is EInstrumentalFlightRules )
            {
                m_FlightRuleType = FlightRulesType.IFR;
            }
            else if (flightRules is EVisualFlightRules )
            {
                m_FlightRuleType = FlightRulesType.VFR;
            }
            else if (flightRules is IFRThenVFRFlightRule)
            {
                m_FlightRuleType = FlightRulesType.IFR_Then_VFR;
            }
            else if (flightRules is VFRThenIFRFlightRule)
            {
                m_FlightRuleType = FlightRulesType.VFR_Then_IFR;
            }

            RaisePropertyChanged(() => SelectedFlightRules);
        }

        public FlightRulesType SelectedFlightRules
        {
            get
            {
                return m_FlightRuleType;
            }
        }

        /// <summary>
        /// returns a string as it should appear on Item 18 (OTHER INFORMATION) on ATC FPL
        /// </summary>
        /// <returns></returns>
        public string GetAtcOtherInfo()
        {   
            StringBuilder returnString = new StringBuilder();
            if (m_FlightDataController != null)
            {
                if (m_FlightDataController.FlightLog != null)
                {
                    EFlightLog flightLog = m_FlightDataController.FlightLog;
                    // Item 18 text is produced only when the log's Parrent is an
                    // EFlightSpecification with both rules and a route; in every other case the
                    // result is an empty string. This differs from ATCOtherInfo, which reads the
                    // spec's stored ATCItem18.
                    if (m_FlightDataController.FlightLog.Parrent is EFlightSpecification flightSpec && flightSpec.FlightRules != null && flightSpec.FlightRoute != null)
                    {
                        returnString.Append(flightSpec.FlightRules.FormatOtherInfo(flightLog));
                    }
                }
            }

            return returnString.ToString();
        }

        public string RouteTime
        {
            get
            {
                // Without a log, the spec's stored total EET string is returned as it is.
                if (m_FlightDataController.FlightLog == null)
                {
                    return m_FlightDataController.FlightSpec.ATCTotalEET;
                }

                // Any destination time above -1 minute is formatted, so 0 gives "0000" and 1 h 50
                // min gives "0150"; lower values give an empty string.
                if (m_FlightDataController.FlightLog.TripPackage.TimePackage.DestinationTime.TimeSpan.TotalMinutes > -1)
                {
                    return m_FlightDataController.FlightLog.TripPackage.TimePackage.DestinationTime.AsTimeSpan().ToString("hhmm");
                }

                return string.Empty;
            }
        }

        public string RouteTimeHours
        {
            get
            {
                // Reads the controller's RouteTime as text and takes its first two characters, so
                // "01:50:00" gives "01"; RouteTimeMinutes takes the characters at positions 3 and
                // 4 of the same text, giving "50".
                return m_FlightDataController.RouteTime.ToString().Substring(0, 2);
            }
        }

        public string RouteTimeMinutes
        {
            get
            {
                return m_FlightDataController.RouteTime.ToString().Substring(3, 2);
                
            }
        }
    
        /// <summary>
        /// Stored on the controller; the setter notifies the view.
        /// </summary>
        public string ATCDispatcherOtherInfo
        {
            get
            {
                return m_FlightDataController.ATCDispatcherOtherInfo;
            }

            set
            {
                m_FlightDataController.ATCDispatcherOtherInfo = value;
                RaisePropertyChanged(() => ATCDispatcherOtherInfo);
            }
        }
        /// <summary>
        /// The text of the spec's item 18 object; the setters that change item 18 fields and flags
        /// re-raise this property.
        /// </summary>
        public string ATCOtherInfo
        {
            get
            {
                return m_FlightDataController.FlightSpec.ATCItem18.ToString();
            }
        }

        public string ATCEndurance
        {
            get
            {
                EAircraft aircraft = Aircraft;
                return "";
            }
        }

        public string ATCEnduranceHours
        {
             get
            {
                EAircraft aircraft = Aircraft;
                return "";
            }
        }

        public string ATCEnduranceMinutes
        {
            get
            {
                EAircraft aircraft = Aircraft;
                return "";
            }
        }

        /// <summary>
        /// The total is prefixed with "000", and the last three characters are kept, so 7 gives
        /// "007" and 1234 gives "234"; without a controller the result is "000".
        /// </summary>
        public string TotalNumberOfPax
        {
            get
            {
                if (m_FlightDataController == null)
                {
                    return "000";
                }
                string Pax = "000" + m_FlightDataController.TotalPax.ToString(CultureInfo.InvariantCulture) +"";

                return Pax.Substring(Pax.Length - 3, 3);
            }
        
        }

        /// <summary>
        /// Passengers and crew are summed and padded the same way, so 5 passengers and 2 crew give
        /// "007".
        /// </summary>
        public string PersonsOnBoard
        {
            get
            {
                if (m_FlightDataController == null)
                {
                    return "000";
                }

                int pax = m_FlightDataController.TotalPax;
                int crew = m_FlightDataController.TotalNumberOfCrew;
                string personOnBoard = "000" + (pax + crew).ToString(CultureInfo.InvariantCulture) + "";
                return personOnBoard.Substring(personOnBoard.Length - 3, 3);
            }

        }

        /// <summary>
        /// Missing info or a null value becomes an empty string, so the letter flags below never
        /// search a null string.
        /// </summary>
        public string ATCEmergencyRadio
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null && Aircraft.ATCInfo.EmergencyRadio != null)
                {
                    return Aircraft.ATCInfo.EmergencyRadio;
                }
                return "";
            }
        }

        /// <summary>
        /// Each of these flags is an ordinal, case-sensitive search for one letter anywhere in the
        /// radio code, so "UV" makes UHF and VHF true and ELBA false.
        /// </summary>
        public bool UHFRadio
        {
            get
            {
                return ATCEmergencyRadio.IndexOf("U", StringComparison.Ordinal) >= 0;
            }
        }

        public bool VHFRadio
        {
            get
            {
                return ATCEmergencyRadio.IndexOf("V", StringComparison.Ordinal) >= 0;
            }

        }

        public bool ELBARadio
        {
            get
            {
                return ATCEmergencyRadio.IndexOf("E", StringComparison.Ordinal) >= 0;
            }

        }

        /// <summary>
        /// The survival code is normalised to an empty string like the radio code, and is searched
        /// by the letters P, D, M and J below.
        /// </summary>
        public string ATCSurvivalEquipment
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null && Aircraft.ATCInfo.Survival != null)
                {
                    return Aircraft.ATCInfo.Survival;
                }
                return "";
            }
        }

        public bool PolarSurvivalEquipment
        {
            get
            {
                return ATCSurvivalEquipment.IndexOf("P", StringComparison.Ordinal) >= 0;
            }
        }

        public bool DessertSurvivalEquipment
        {
            get
            {
                return ATCSurvivalEquipment.IndexOf("D", StringComparison.Ordinal) >= 0;
            }
        }

        public bool MaritimeSurvivalEquipment
        {
            get
            {
                return ATCSurvivalEquipment.IndexOf("M", StringComparison.Ordinal) >= 0;
            }
        }

        public bool JungleSurvivalEquipment
        {
            get
            {
                return ATCSurvivalEquipment.IndexOf("J", StringComparison.Ordinal) >= 0;
            }
        }

        /// <summary>
        /// The jacket code is normalised to an empty string in the same way, and is searched by the
        /// letters L, F, U and V below.
        /// </summary>
        public string ATCJackets
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null && Aircraft.ATCInfo.Jackets != null)
                {
                    return Aircraft.ATCInfo.Jackets;
                }
                return "";
            }
        }

        public bool LightJackets
        {
            get
            {
                return ATCJackets.IndexOf("L", StringComparison.Ordinal) >= 0;
            }
        }

        public bool FlouresJackets
        {
            get
            {
                return ATCJackets.IndexOf("F", StringComparison.Ordinal) >= 0;
            }
        }

        public bool UHFJackets
        {
            get
            {
                return ATCJackets.IndexOf("U", StringComparison.Ordinal) >= 0;
            }
        }

        public bool VHFJackets
        {
            get
            {
                return ATCJackets.IndexOf("V", StringComparison.Ordinal) >= 0;
            }
        }

        
        /// <summary>
        /// Unlike the radio, survival and jacket codes, this value, the capacity, the colours and
        /// the remarks are returned as they are, without replacing a null value.
        /// </summary>
        public string ATCDinghiesNumber
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null )
                {
                    return Aircraft.ATCInfo.NumberOfDinggues;
                }
                return "";
            }
        }

        public string ATCDinghiesCapacity
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null)
                {
                    return Aircraft.ATCInfo.Capacity;
                }
                return "";
            }
        }

        /// <summary>
        /// False when no aircraft or no ATC info is available; DinghieCover exposes the same value.
        /// </summary>
        public bool ATCDinghiesCover
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null)
                {
                    return Aircraft.ATCInfo.Cover;
                }
                return false;
            }
        }

        public bool DinghieCover
        {
            get
            {
                return ATCDinghiesCover;
            }
        }

        public string ATCDinghiesColor
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null)
                {
                    return Aircraft.ATCInfo.DinghyColor;
                }
                return "";
            }
        }
        public string ATCAircraftColor
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null)
                {
                    return Aircraft.ATCInfo.ColorAndMarkings;
                }
                return "";
            }
        }

        public string ATCRemarks
        {
            get
            {
                if (Aircraft != null && Aircraft.ATCInfo != null)
                {
                    return Aircraft.ATCInfo.Remarks;
                }
                return "";
            }
        }

        /// <summary>
        /// The PIC's full name, or an empty string when no PIC is set.
        /// </summary>
        public string PIC => m_FlightDataController.PIC?.FullName ?? "";

        /// <summary>
        /// The viewer's PDF path binds to this property; Update raises it when a generation has
        /// finished and no rerun is queued.
        /// </summary>
        public string ATCPdfPath => m_FlightDataController?.ATCPDFPath;

        /// <summary>
        /// False when the controller or the spec is missing, as for the destination counterpart
        /// below.
        /// </summary>
        public bool IsDepartureAirportUserDefined
        {
            get
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return false;
                }

                return m_FlightDataController.FlightSpec.IsDepartureAirportUserDefined;
            }
        }

        public bool ShouldZZZZBeUsedAsDepartureAirportDesignator
        {
            get
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return false;
                }

                return m_FlightDataController.FlightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator;
            }
            // Setting true appends the spec's departure item 18 string to item 18, and setting
            // false removes the DEP field; item 18 is then re-raised so the view shows the new
            // text.
            set
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return;
                }

                m_FlightDataController.FlightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator = value;
                if (value)
                {
                    var item18 = m_FlightDataController.FlightSpec.ATCItem18;
                    item18.Append(m_FlightDataController.FlightSpec.ATCItem18DepString);
                }
                else
                {
                    m_FlightDataController.FlightSpec.ATCItem18.RemoveField(Item18Fields.DEP);
                }

                RaisePropertyChanged(() => ShouldZZZZBeUsedAsDepartureAirportDesignator);
                RaisePropertyChanged(() => ATCOtherInfo);
            }
        }
        public bool IsDestinationAirportUserDefined
        {
            get
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return false;
                }

                return m_FlightDataController.FlightSpec.IsDestinationAirportUserDefined;
            }
        }

        public bool ShouldZZZZBeUsedAsDestinationAirportDesignator
        {
            get
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return false;
                }

                return m_FlightDataController.FlightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator;
            }
            set
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return;
                }

                m_FlightDataController.FlightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator = value;
                if (value)
                {
                    // The DEST field is built from the spec's destination airport name in
                    // invariant upper case, so a name of "Home strip" gives "DEST/HOME STRIP".
                    var fieldString = $"{Item18Fields.DEST.ToString()}/{m_FlightDataController.FlightSpec.DestinationAirport.Name.ToUpperInvariant()}";
                    m_FlightDataController.FlightSpec.ATCItem18.Append(fieldString);
                }
                else
                {
                    m_FlightDataController.FlightSpec.ATCItem18.RemoveField(Item18Fields.DEST);
                }

                RaisePropertyChanged(() => ShouldZZZZBeUsedAsDestinationAirportDesignator);
                RaisePropertyChanged(() => ATCOtherInfo);
            }
        }

        /// <summary>
        /// Update forces this to true when a user-defined airport changes, so the editable ATC
        /// fields open by themselves.
        /// </summary>
        public bool IsEditableATCInfoExpanded
        {
            get => m_IsEditableATCInfoExpanded;
            set
            {
                m_IsEditableATCInfoExpanded = value;
                RaisePropertyChanged(() => IsEditableATCInfoExpanded);
            }
        }


        #endregion
        #endregion

        #region Notification related methods

        /// <summary>
        /// The function called when somethings in the flight specifications has been updated
        /// </summary>
        /// <param name="source">the subject that generated the notification</param>
        /// <param name="raisedEvent">the event enum that was raised</param>
        /// <param name="args">additional event arguments</param>
        /// <returns>returns true, just because...</returns>
        public void OnExceptionoccurred(ASException ex)
        {
        }

        /// <summary>
        /// Dispatches on the event kind; each branch handles one controller notification, and the
        /// method always returns true.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // A generation has finished. If a refresh was queued in the meantime, another run
            // starts with freshly built parameters and the busy flag stays set; otherwise the busy
            // flag is cleared and the path is announced to the viewer. For example, refresh A
            // starts, refresh B arrives and is queued, A's finish starts run C, and only C's PDF
            // is shown.
            if (raisedEvent.Equals(CFlightDataController.ATCPDFPathChanged))
            {
                ASLogManager.Instance.GetLogger(typeof(ATCInfoViewModel)).Debug("PPS-6061 - ATCPDFPathChanged - Locking");
                lock (m_PDFLock)
                {
                    if (m_ShouldRestartPdfGeneration)
                    {
                        ASLogManager.Instance.GetLogger(typeof(ATCInfoViewModel)).Debug("PPS-6061 - ATCPDFPathChanged - Restarting Pdf Generation");
                        m_ShouldRestartPdfGeneration = false;
                        m_IsGeneratingPdf = true;
                        m_FlightDataController.StartATCFormGeneration(GenerateATCParameteres());
                        ASLogManager.Instance.GetLogger(typeof(ATCInfoViewModel)).Debug("PPS-6061 - ATCPDFPathChanged - Pdf Generation Completed");
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(ATCInfoViewModel)).Debug("PPS-6061 - ATCPDFPathChanged - Raising ATCPdfPath Property Changed");
                        m_IsGeneratingPdf = false;
                        RaisePropertyChanged(() => ATCPdfPath);
                    }
                }

                ASLogManager.Instance.GetLogger(typeof(ATCInfoViewModel)).Debug("PPS-6061 - ATCPDFPathChanged - Lock ended");
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                if (!FlightSpec.IsValid && AutoRefreshPDF)
                {
                    PreviewItem.SignalNewDataAvailable();
                }
                // Interface operands compare references here, so any different airport instance
                // counts as a change; at the first event the stored values are null, so any
                // non-null airport counts as changed.
                if (IsDepartureAirportUserDefined || IsDestinationAirportUserDefined)
                {
                    if ( m_DepartureAirport != m_FlightDataController.DepartureAirport || m_DestinationAirport != m_FlightDataController.DestinationAirport)
                    {
                        IsEditableATCInfoExpanded = true;
                    }
                }
                // The DEP and DEST fields are removed from item 18 whenever the matching airport
                // is not user-defined, so that those fields do not stay in the text after the
                // airport switches to a database airport.
                if (!IsDepartureAirportUserDefined)
                {
                    m_FlightDataController.FlightSpec.ATCItem18.RemoveField(Item18Fields.DEP);
                }
                if (!IsDestinationAirportUserDefined)
                {
                    m_FlightDataController.FlightSpec.ATCItem18.RemoveField(Item18Fields.DEST);
                }
                // The airports are stored only after the comparison above, which always compares
                // against the previous event's airports.
                m_DepartureAirport = m_FlightDataController.DepartureAirport;
                m_DestinationAirport = m_FlightDataController.DestinationAirport;

                // These properties all derive from the specification, so each one is re-raised for
                // the bound view.
                RaisePropertyChanged(() => CanEnableEET);
                RaisePropertyChanged(() => AircraftTypeOfFlight);
                RaisePropertyChanged(() => ATCOtherInfo);
                RaisePropertyChanged(() => FlightSpecDestinationAirportICAOCode);
                RaisePropertyChanged(() => DepartureAirportICAOCode);
                RaisePropertyChanged(() => FlightSpecDepartureAirportICAOCode);
                RaisePropertyChanged(() => DestinationAirportICAOCode);
                RaisePropertyChanged(() => IsDepartureAirportUserDefined);
                RaisePropertyChanged(() => IsDestinationAirportUserDefined);
                RaisePropertyChanged(() => IsEditableATCInfoExpanded);
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent))
            {
                // A new flight log marks the preview as stale only while auto refresh is on.
                if( AutoRefreshPDF )
                {
                    PreviewItem.SignalNewDataAvailable();
                }
            }

            return true;
        }

        #endregion

        /// <summary>
        /// Builds the PDF viewer with this object as its DataContext; the binding has no explicit
        /// source, so it resolves ATCPdfPath through that DataContext and reloads whenever that
        /// property is raised.
        /// </summary>
        public UIElement CreateATCPreviewContent()
        {
            Viewer viewer;

            viewer = new Viewer( FlightSpec.User,m_Header );
            viewer.DataContext = this;
            viewer.PDFSaveFileName = FlightSpec.CreateDefaultFilename() + " - ATC";


            Binding myBinding = new Binding();
            myBinding.Path = new PropertyPath("ATCPdfPath");
            viewer.SetBinding(Viewer.PDFFilePathProperty, myBinding);

            return viewer;
        }
        /// <summary>
        /// Reaches the viewer through the target object of the preview's GenerateUIElement
        /// delegate, then through that object's preview item's UIElement; any exception along the
        /// way is ignored, and the file name is left as it was.
        /// </summary>
        public void RefreshPDFSaveFileName( string fileName )
        {
            try
            {
                ((Viewer)((ATCInfoViewModel)PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement).PDFSaveFileName = fileName + " - ATC"; 
            }
            catch( Exception )
            {                
            }
        }

        #region IPreviewEnabledViewModel Members

        /// <summary>
        /// The header is copied when the item is first created, and the item's render and refresh
        /// callbacks are wired to CreateATCPreviewContent and RefreshPreview.
        /// </summary>
        public ASPreviewItem PreviewItem => m_ATCPreviewItem ?? (m_ATCPreviewItem = new ASPreviewItem
        {
            Header = m_Header,
            GenerateUIElement = CreateATCPreviewContent,
            RefreshContent = RefreshPreview
        });

        /// <summary>
        /// While a generation runs, a call only sets the restart flag, so any number of calls
        /// collapse into one rerun; otherwise the busy flag is set and the parameters are built and
        /// sent while the lock is still held.
        /// </summary>
        public void RefreshPreview()
        {
            lock (m_PDFLock)
            {
                if (m_IsGeneratingPdf)
                {
                    m_ShouldRestartPdfGeneration = true;
                    return;
                }

                m_IsGeneratingPdf = true;

                var parameters = GenerateATCParameteres();

                m_FlightDataController.StartATCFormGeneration(parameters);
            }
        }

        #endregion

        /// <summary>
        /// Raised with empty arguments; having no subscribers is allowed.
        /// </summary>
        private void RaiseAutoGeneratePDFChanged()
        {
            if (AutoGeneratePDFStateChanged != null)
                AutoGeneratePDFStateChanged(this, EventArgs.Empty);
        }

        #region IGuideEnabledViewModel Members

        /// <summary>
        /// The guide members accept every change, always report a valid state and ignore selection
        /// changes.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            return true;
        }

        public ValidationState GetValidationState()
        {
            return ValidationState.Valid;
        }

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            //do nothing
        }

        #endregion

        /// <summary>
        /// The setter notifies the view and raises AutoGeneratePDFStateChanged even when the value
        /// is unchanged; HandleATCPDFGenerationException uses it to switch auto refresh off.
        /// </summary>
        public bool AutoRefreshPDF
        {
            get { return m_AutoRefreshPDF; }
            set 
            { 
                m_AutoRefreshPDF = value;
                RaisePropertyChanged(() => AutoRefreshPDF);
                RaiseAutoGeneratePDFChanged();
            }
        }
        /// <summary>
        /// Lets callers that change the flight rules or item 18 from outside refresh both texts in
        /// one call.
        /// </summary>
        public void RaiseATCOtherInfoChanged()
        {
            RaisePropertyChanged(() => AircraftFlightRules);
            RaisePropertyChanged(() => ATCOtherInfo);
        }
    }
}
