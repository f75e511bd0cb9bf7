/*
 * Presents one flight log's ATC flight plan data as short letter codes and padded strings, gathers
 * them into a keyed parameter dictionary, and produces an ATC PDF for a preview pane. A preview
 * refresh goes to RefreshPreview, which starts a low priority worker thread running
 * GenerateATCForm. That thread builds the parameters, asks the document manager for a PDF path,
 * stores it and calls Update. Update and the failure handler then either start one more run, when
 * a refresh arrived in the meantime, or clear the busy flag. Both flags are read and written only
 * under m_PDFLock, because the worker thread and callers of RefreshPreview share them.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq.Expressions;
using System.Threading;
using System.Windows;
using System.Windows.Data;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public class ATCViewModel : ASViewModelBase, IObserver, IPreviewEnabledViewModel
    {
        /// <summary>
        /// Serves only as a gate for ATCRoute. While it is empty the getter returns an empty route;
        /// once any non-empty text has been set, the getter returns the flight specification's
        /// route instead.
        /// </summary>
        private string m_ATCRouteString = string.Empty;
        private bool m_IsEditableATCInfoExpanded = false;

        /// <summary>
        /// Source of nearly every property below and assigned once in the constructor.
        /// GenerateATCParameteres checks it for null and, if so, fills each key with an empty
        /// string.
        /// </summary>
        private readonly EDTOFlightLog m_FlightLog;
        /// <summary>
        /// Guards m_IsGeneratingPdf and m_ShouldRestartPdfGeneration, which both the refresh entry
        /// point and the worker thread's completion paths change.
        /// </summary>
        private readonly object m_PDFLock = new object();
        /// <summary>
        /// Built once in the constructor for the current application user; GenerateATCForm uses it
        /// on the worker thread to turn the parameter dictionary into a PDF file path.
        /// </summary>
        private MFlightDocumentManager m_documentMananger;
        /// <summary>
        /// True from the moment a generation run starts until a run finishes with no restart
        /// pending; while it is true, RefreshPreview only records a restart request.
        /// </summary>
        private bool m_IsGeneratingPdf;
        /// <summary>
        /// Set when a refresh arrives during a run. The finishing run consumes it and starts
        /// exactly one new run, so any number of refreshes during one run collapse into a single
        /// rerun.
        /// </summary>
        private bool m_ShouldRestartPdfGeneration;
        private ASPreviewItem m_ATCPreviewItem;
        private static ASLog m_log = ASLogManager.Instance.GetLogger(typeof(ATCViewModel));

        /// <summary>
        /// Raised by the AutoRefreshPDF setter each time that property is set.
        /// </summary>
        public event EventHandler AutoGeneratePDFStateChanged;

        /// <summary>
        /// Builds the document manager for the current application user, then signals the preview
        /// item, which the PreviewItem getter creates on this first access.
        /// </summary>
        public ATCViewModel(EDTOFlightLog dtoFlightLog)
            : base()
        {
            this.m_FlightLog = dtoFlightLog;
            var user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetCurrentUser();
            this.m_documentMananger = new MFlightDocumentManager(user);

            this.PreviewItem.SignalNewDataAvailable();
        }

        public override void OnClose()
        {
            base.OnClose();
        }

        /// <summary>
        /// Produces the named values handed to the document manager's ATC form generator. Both
        /// branches add the same 35 keys, so the generator receives one key set whether or not a
        /// flight log exists.
        /// </summary>
        public Dictionary<string, string> GenerateATCParameteres()
        {
            var atcParameters = new Dictionary<string, string>();
            if (m_FlightLog == null)
            {
                // With no flight log each key still gets an entry, holding an empty string.
                atcParameters.Add("FlightLogID", "");
                atcParameters.Add("sDepAPT", "");
                atcParameters.Add("sDestAPT", "");
                atcParameters.Add("sSTD", "");
                atcParameters.Add("CurAlternApt", "");
                atcParameters.Add("sTOA", "");
                atcParameters.Add("sATCID", "");
                atcParameters.Add("sATCRule", "");
                atcParameters.Add("sATCType", "");
                atcParameters.Add("sATCNum", "");
                atcParameters.Add("sATCWake", "");
                atcParameters.Add("sATCEqui", "");
                atcParameters.Add("sATCSSR", "");
                atcParameters.Add("sATCDep", "");
                atcParameters.Add("sATCTime", "");
                atcParameters.Add("sATCSpeed", "");
                atcParameters.Add("sATCFL", "");
                atcParameters.Add("sATCRoute", "");
                atcParameters.Add("sATCDest", "");
                atcParameters.Add("sATCEET", "");
                atcParameters.Add("sATCAlt1", "");
                atcParameters.Add("sATCAlt2", "");
                atcParameters.Add("sATCInfo", "");
                atcParameters.Add("sATCEndu", "");
                atcParameters.Add("sATCPers", "");
                atcParameters.Add("sATCRadi", "");
                atcParameters.Add("sATCSurv", "");
                atcParameters.Add("sATCJack", "");
                atcParameters.Add("sATCDing", "");
                atcParameters.Add("sATCCap", "");
                atcParameters.Add("sATCCover", "");
                atcParameters.Add("sATCColo", "");
                atcParameters.Add("sATCAcco", "");
                atcParameters.Add("sATCRem", "");
                atcParameters.Add("sATCPIC", "");
            }
            else
            {
                // Several keys repeat one source: sDepAPT and sATCDep both take the departure
                // code, sSTD and sATCTime the HHmm departure time, sDestAPT and sATCDest the
                // destination, and CurAlternApt and sATCAlt1 the first alternate.
                atcParameters.Add("FlightLogID", this.FLTNumber);
                atcParameters.Add("sDepAPT", this.DepartureAirportICAOCode);
                atcParameters.Add("sDestAPT", this.DestinationAirportICAOCode);
                atcParameters.Add("sSTD", this.DepartureTime);
                atcParameters.Add("CurAlternApt", this.ALT1ICAOCode);
                atcParameters.Add("sTOA", this.AircraftICAOId);
                atcParameters.Add("sATCID", this.ATCCallsign);
                atcParameters.Add("sATCRule", this.AircraftFlightRules);
                atcParameters.Add("sATCType", this.AircraftTypeOfFlight);
                // Invariant culture keeps the count free of culture-specific digit formatting; the
                // getter falls back to 1 when ATC data is missing.
                atcParameters.Add("sATCNum", this.NumberOfAircrafts.ToString(CultureInfo.InvariantCulture));
                atcParameters.Add("sATCWake", this.AircraftWakeTurbulenceCategory);
                atcParameters.Add("sATCEqui", this.AircraftEquipment);
                atcParameters.Add("sATCSSR", this.AircraftSSR);
                atcParameters.Add("sATCDep", this.DepartureAirportICAOCode);
                atcParameters.Add("sATCTime", this.DepartureTime);
                atcParameters.Add("sATCSpeed", this.AircraftCruiseSpeed);
                atcParameters.Add("sATCFL", this.Flightlevel);
                var atcRoute = this.ATCRoute;
                // Flattens a multi-line route onto one line. Environment.NewLine is replaced
                // first, so each line break becomes a space; the single Replace pass then halves
                // runs of spaces, e.g. four spaces become two.
                if (!string.IsNullOrEmpty(atcRoute))
                {
                    atcRoute = atcRoute.Replace(Environment.NewLine, " ");
                    atcRoute = atcRoute.Replace("  ", " "); //We don't want double whitespaces
                }
                atcParameters.Add("sATCRoute", atcRoute);
                atcParameters.Add("sATCDest", this.DestinationAirportICAOCode);
                atcParameters.Add("sATCEET", this.RouteTime);
                atcParameters.Add("sATCAlt1", this.ALT1ICAOCode);
                atcParameters.Add("sATCAlt2", this.ALT2ICAOCode);
                atcParameters.Add("sATCInfo", this.ATCOtherInfo);
                atcParameters.Add("sATCPers", this.PersonsOnBoard);
                atcParameters.Add("sATCRadi", this.ATCEmergencyRadio);
                atcParameters.Add("sATCSurv", this.ATCSurvivalEquipment);
                atcParameters.Add("sATCJack", this.ATCJackets);
                atcParameters.Add("sATCDing", this.ATCDinghiesNumber);
                atcParameters.Add("sATCCap", this.ATCDinghiesCapacity);
                atcParameters.Add("sATCEndu", this.ATCEndurance);
                // The form gets the letter C only for covered dinghies and an empty string
                // otherwise, including when there is no aircraft ATC info.
                atcParameters.Add("sATCCover", this.ATCDinghiesCover ? "C" : "");
                atcParameters.Add("sATCColo", this.ATCDinghiesColor);
                atcParameters.Add("sATCAcco", this.ATCAircraftColor);
                atcParameters.Add("sATCRem", this.ATCRemarks);
                atcParameters.Add("sATCPIC", this.PIC);
            }

            return atcParameters;
        }

        /// <summary>
        /// Reads and writes straight through to the flight specification, with no null check.
        /// </summary>
        public string FLTNumber
        {
            get { return m_FlightLog.FlightSpecification.FLTNumber; }
            set { m_FlightLog.FlightSpecification.FLTNumber = value; }
        }

        public string ATCCallsign
        {
            get { return m_FlightLog.FlightSpecification.ATCCallsign; }
        }

        /// <summary>
        /// Shared source for the aircraft-based getters below, each of which returns an empty
        /// string or false when it is null.
        /// </summary>
        public EDTOAircraft Aircraft
        {
            get { return m_FlightLog.FlightSpecification.Aircraft; }
        }

        /// <summary>
        /// Maps flight rules to a one-letter code: IFR to I, VFR to V, IFR then VFR to Y, VFR then
        /// IFR to Z. Missing ATC data or any other value gives an empty string.
        /// </summary>
        public string AircraftFlightRules
        {
            get
            {
                if (m_FlightLog.FlightSpecification.ATCData == null) return "";

                if (m_FlightLog.FlightSpecification.ATCData.FlightRules == EDTOATCFlightRules.IFR) return "I";
                if (m_FlightLog.FlightSpecification.ATCData.FlightRules == EDTOATCFlightRules.VFR) return "V";
                if (m_FlightLog.FlightSpecification.ATCData.FlightRules == EDTOATCFlightRules.IFRToVFR) return "Y";
                if (m_FlightLog.FlightSpecification.ATCData.FlightRules == EDTOATCFlightRules.VFRToIFR) return "Z";

                return string.Empty;
            }
        }

        /// <summary>
        /// Maps the flight type to a one-letter code: General G, Military M, NonScheduled N, Other
        /// X, Scheduled S. A missing specification or ATC data, or an unlisted type, gives an empty
        /// string.
        /// </summary>
        public string AircraftTypeOfFlight
        {
            get
            {
                if ((m_FlightLog.FlightSpecification != null) && m_FlightLog.FlightSpecification.ATCData != null)
                {
                    if (m_FlightLog.FlightSpecification.ATCData.ATCFlightType == EDTOATCFlightType.General)
                        return "G";
                    if (m_FlightLog.FlightSpecification.ATCData.ATCFlightType == EDTOATCFlightType.Military)
                        return "M";
                    if (m_FlightLog.FlightSpecification.ATCData.ATCFlightType == EDTOATCFlightType.NonScheduled)
                        return "N";
                    if (m_FlightLog.FlightSpecification.ATCData.ATCFlightType == EDTOATCFlightType.Other)
                        return "X";
                    if (m_FlightLog.FlightSpecification.ATCData.ATCFlightType == EDTOATCFlightType.Scheduled)
                        return "S";
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Reads default to 1 when the flight log, specification or ATC data is missing; the setter
        /// has no such checks and writes straight into the ATC data.
        /// </summary>
        public int NumberOfAircrafts
        {
            get
            {
                if (m_FlightLog == null || m_FlightLog.FlightSpecification == null ||
                    m_FlightLog.FlightSpecification.ATCData == null)
                    return 1;

                return m_FlightLog.FlightSpecification.ATCData.NumberOfAircrafts;
            }
            set { m_FlightLog.FlightSpecification.ATCData.NumberOfAircrafts = value; }
        }

        public string AircraftICAOId
        {
            get
            {
                if (Aircraft == null)
                    return "";

                return Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId;
            }
        }

        /// <summary>
        /// Heavy, Light and Medium map to H, L and M, and every other category falls through to S;
        /// a missing aircraft gives an empty string.
        /// </summary>
        public string AircraftWakeTurbulenceCategory
        {
            get
            {
                if (Aircraft == null)
                    return "";

                if (Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory ==
                    EDTOAircraftWakeTurbulenceCategory.Heavy)
                    return "H";
                if (Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory ==
                    EDTOAircraftWakeTurbulenceCategory.Light)
                    return "L";
                if (Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory ==
                    EDTOAircraftWakeTurbulenceCategory.Medium)
                    return "M";

                return "S";
            }
        }

        /// <summary>
        /// Uses the equipment object's own ToString, so the text written to the form is whatever
        /// that type produces; AircraftSSR below does the same for the surveillance part.
        /// </summary>
        public string AircraftEquipment
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ToString();
            }
        }

        public string AircraftSSR
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ToString();
            }
        }

        /// <summary>
        /// Uses the airport's Identifier, with an empty string for a missing specification or
        /// airport. The destination getter and both alternate getters below follow the same
        /// pattern.
        /// </summary>
        public string DepartureAirportICAOCode
        {
            get
            {
                if (m_FlightLog.FlightSpecification == null || m_FlightLog.FlightSpecification.DepartureAirport == null)
                    return "";

                return m_FlightLog.FlightSpecification.DepartureAirport.Identifier;
            }
        }

        public string DestinationAirportICAOCode
        {
            get
            {
                if (m_FlightLog.FlightSpecification == null ||
                    m_FlightLog.FlightSpecification.DestinationAirport == null)
                    return "";

                return m_FlightLog.FlightSpecification.DestinationAirport.Identifier;
            }
        }

        public string ALT1ICAOCode
        {
            get
            {
                if (m_FlightLog.FlightSpecification == null ||
                    m_FlightLog.FlightSpecification.ALT1 == null)
                    return "";

                return m_FlightLog.FlightSpecification.ALT1.Identifier;
            }
        }

        public string ALT2ICAOCode
        {
            get
            {
                if (m_FlightLog.FlightSpecification == null ||
                    m_FlightLog.FlightSpecification.ALT2 == null)
                    return "";

                return m_FlightLog.FlightSpecification.ALT2.Identifier;
            }
        }

        /// <summary>
        /// DateTime.MinValue marks an unset departure time and yields an empty string. Otherwise
        /// HHmm gives a four-digit 24-hour time, e.g. 14:05 becomes 1405; the two getters below
        /// split the same value into HH and mm.
        /// </summary>
        public string DepartureTime
        {
            get
            {
                if ((m_FlightLog.FlightSpecification == null) ||
                    (m_FlightLog.FlightSpecification.DepartureTime == DateTime.MinValue))
                    return "";

                return m_FlightLog.FlightSpecification.DepartureTime.ToString("HHmm");
            }
        }

        public string DepartureTimeHours
        {
            get
            {
                if ((m_FlightLog.FlightSpecification == null) ||
                    (m_FlightLog.FlightSpecification.DepartureTime == DateTime.MinValue))
                    return "";

                return m_FlightLog.FlightSpecification.DepartureTime.ToString("HH");
            }
        }

        public string DepartureTimeMinutes
        {
            get
            {
                if ((m_FlightLog.FlightSpecification == null) ||
                    (m_FlightLog.FlightSpecification.DepartureTime == DateTime.MinValue))
                    return "";

                return m_FlightLog.FlightSpecification.DepartureTime.ToString("mm");
            }
        }

        /// <summary>
        /// Builds the cruising speed field as a unit letter plus zero-padded digits. The value is
        /// prefixed with zeros and only the last four characters are kept (three for Mach), e.g.
        /// 450 knots gives 0000450 and then N0450. A value of 850 in any unit other than knots or
        /// Mach gives K0850.
        /// </summary>
        public string AircraftCruiseSpeed
        {
            get
            {
                if ((Aircraft == null) || (Aircraft.TrueAirSpeed == null))
                    return "";

                double value = Aircraft.TrueAirSpeed.Value;
                string sValue = string.Empty;

                if (Aircraft.TrueAirSpeed.Unit == SpeedUnit.KTS)
                {
                    sValue = string.Format("0000{0}", value.ToString(CultureInfo.InvariantCulture));
                    sValue = string.Format("N{0}", sValue.Substring(sValue.Length - 4));
                }
                else if (Aircraft.TrueAirSpeed.Unit == SpeedUnit.MACH)
                {
                    // A fractional Mach number becomes hundredths, e.g. 0.82 becomes 82, padded to
                    // 00082 and cut to M082. A whole number is used as is, so 1 gives M001.
                    if (value % 1 != 0)
                        value = Math.Round(value * 100);
                    sValue = string.Format("000{0}", value.ToString(CultureInfo.InvariantCulture));
                    sValue = string.Format("M{0}", sValue.Substring(sValue.Length - 3));
                }
                else
                {
                    sValue = string.Format("0000{0}", value.ToString(CultureInfo.InvariantCulture));
                    sValue = string.Format("K{0}", sValue.Substring(sValue.Length - 4));
                }

                return sValue;
            }
        }

        /// <summary>
        /// The level string comes entirely from the flight specification's GetATCFlightLevel; only
        /// a missing log or specification is handled here.
        /// </summary>
        public string Flightlevel
        {
            get
            {
                if (m_FlightLog?.FlightSpecification == null)
                    return "";

                return m_FlightLog.FlightSpecification.GetATCFlightLevel();
            }
        }

        /// <summary>
        /// Returns the flight specification's ATCRoute, not the stored string. The stored string
        /// only decides whether anything is returned at all, so an empty or never-set value hides
        /// the route.
        /// </summary>
        public string ATCRoute
        {
            get
            {
                if ((m_FlightLog == null) || (m_FlightLog.FlightSpecification == null) ||
                    (m_FlightLog.FlightSpecification.FlightRoute == null) || string.IsNullOrEmpty(m_ATCRouteString))
                    return "";

                return m_FlightLog.FlightSpecification.FlightRoute.ATCRoute;
            }
            set { m_ATCRouteString = value; }
        }

        /// <summary>
        /// Converts the flight log's actual flight time to hhmm, taking hours, minutes or, for any
        /// other unit, seconds as the source unit. TimeSpan's hh is the hours part within a day, so
        /// 2.5 hours gives 02:30 and then 0230, while 26 hours gives 0200.
        /// </summary>
        public string RouteTime
        {
            get
            {
                if ((m_FlightLog != null) && (m_FlightLog.FlightTimes != null) &&
                    (m_FlightLog.FlightTimes.ActualTime != null))
                {
                    EDTOTime time = m_FlightLog.FlightTimes.ActualTime;
                    if (time.Unit == TimeUnit.Hours)
                        return TimeSpan.FromHours(time.Value).ToString("hhmm");
                    if (time.Unit == TimeUnit.Minutes)
                        return TimeSpan.FromMinutes(time.Value).ToString("hhmm");

                    return TimeSpan.FromSeconds(time.Value).ToString("hhmm");
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Same conversion as RouteTime, but returns the Hours component without padding, so 2.5
        /// hours gives 2; RouteTimeMinutes below gives 30 for the same value.
        /// </summary>
        public string RouteTimeHours
        {
            get
            {
                if ((m_FlightLog != null) && (m_FlightLog.FlightTimes != null) &&
                    (m_FlightLog.FlightTimes.ActualTime != null))
                {
                    EDTOTime time = m_FlightLog.FlightTimes.ActualTime;
                    if (time.Unit == TimeUnit.Hours)
                        return TimeSpan.FromHours(time.Value).Hours.ToString();
                    if (time.Unit == TimeUnit.Minutes)
                        return TimeSpan.FromMinutes(time.Value).Hours.ToString();

                    return TimeSpan.FromSeconds(time.Value).Hours.ToString();
                }

                return string.Empty;
            }
        }

        public string RouteTimeMinutes
        {
            get
            {
                if ((m_FlightLog != null) && (m_FlightLog.FlightTimes != null) &&
                    (m_FlightLog.FlightTimes.ActualTime != null))
                {
                    EDTOTime time = m_FlightLog.FlightTimes.ActualTime;
                    if (time.Unit == TimeUnit.Hours)
                        return TimeSpan.FromHours(time.Value).Minutes.ToString();
                    if (time.Unit == TimeUnit.Minutes)
                        return TimeSpan.FromMinutes(time.Value).Minutes.ToString();

                    return TimeSpan.FromSeconds(time.Value).Minutes.ToString();
                }

                return string.Empty;
            }
        }

        public string ATCOtherInfo
        {
            get
            {
                if ((m_FlightLog == null) || (m_FlightLog.FlightSpecification == null))
                    return string.Empty;

                return m_FlightLog.FlightSpecification.ATCItem18Code;
            }
        }

        /// <summary>
        /// Formats the ATC endurance the same way RouteTime formats flight time, including the
        /// seconds fallback for any unit other than hours and minutes. The Hours and Minutes
        /// variants below split it as RouteTimeHours and RouteTimeMinutes do.
        /// </summary>
        public string ATCEndurance
        {
            get
            {
                if ((m_FlightLog.FlightTimes == null) || (m_FlightLog.FlightTimes.ATCEndurance == null))
                    return "";

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Hours)
                    return TimeSpan.FromHours(m_FlightLog.FlightTimes.ATCEndurance.Value).ToString("hhmm");

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Minutes)
                    return TimeSpan.FromMinutes(m_FlightLog.FlightTimes.ATCEndurance.Value).ToString("hhmm");

                return TimeSpan.FromSeconds(m_FlightLog.FlightTimes.ATCEndurance.Value).ToString("hhmm");
            }
        }

        public string ATCEnduranceHours
        {
            get
            {
                if ((m_FlightLog.FlightTimes == null) || (m_FlightLog.FlightTimes.ATCEndurance == null))
                    return "";

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Hours)
                    return TimeSpan.FromHours(m_FlightLog.FlightTimes.ATCEndurance.Value).Hours.ToString();

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Minutes)
                    return TimeSpan.FromMinutes(m_FlightLog.FlightTimes.ATCEndurance.Value).Hours.ToString();

                return TimeSpan.FromSeconds(m_FlightLog.FlightTimes.ATCEndurance.Value).Hours.ToString();
            }
        }

        public string ATCEnduranceMinutes
        {
            get
            {
                if ((m_FlightLog.FlightTimes == null) || (m_FlightLog.FlightTimes.ATCEndurance == null))
                    return "";

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Hours)
                    return TimeSpan.FromHours(m_FlightLog.FlightTimes.ATCEndurance.Value).Minutes.ToString();

                if (m_FlightLog.FlightTimes.ATCEndurance.Unit == TimeUnit.Minutes)
                    return TimeSpan.FromMinutes(m_FlightLog.FlightTimes.ATCEndurance.Value).Minutes.ToString();

                return TimeSpan.FromSeconds(m_FlightLog.FlightTimes.ATCEndurance.Value).Minutes.ToString();
            }
        }

        /// <summary>
        /// Pads the total passenger count to three digits by prefixing zeros and keeping the last
        /// three characters, e.g. 7 gives 0007 and then 007, while 1234 keeps only 234. Missing
        /// data gives 000.
        /// </summary>
        public string TotalNumberOfPax
        {
            get
            {
                if ((m_FlightLog == null) || (m_FlightLog.FlightSpecification == null) ||
                    (m_FlightLog.FlightSpecification.PaxCompartmentList == null))
                    return "000";

                string result =
                    string.Format("000{0}",
                        m_FlightLog.FlightSpecification.PaxCompartmentList.TotalNumberOfPax.ToString(CultureInfo
                            .InvariantCulture));

                return result.Substring(result.Length - 3, 3);
            }
        }

        /// <summary>
        /// Returns the persons-on-board text as written unless it parses as a non-negative number,
        /// which is then padded to three digits, e.g. 12 gives 012. TBN, compared
        /// case-insensitively, unparsable text and negative numbers such as -3 are returned
        /// unchanged. NumberStyles.Any also accepts forms such as surrounding spaces or a leading
        /// plus sign.
        /// </summary>
        public string PersonsOnBoard
        {
            get
            {
                int i;

                if ((m_FlightLog != null) && (m_FlightLog.FlightSpecification != null) &&
                    (m_FlightLog.FlightSpecification.ATCData != null) &&
                    (m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo != null))
                {
                    if (!m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.PersonsOnBoard.Equals("TBN",
                            StringComparison.InvariantCultureIgnoreCase) &&
                        int.TryParse(m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.PersonsOnBoard,
                                     NumberStyles.Any,
                            CultureInfo.InvariantCulture,
                            out i) && i > -1)
                        return i.ToString("D3", CultureInfo.InvariantCulture);

                    return m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.PersonsOnBoard;
                }


                return string.Empty;
            }
        }

        /// <summary>
        /// The three flags below search this text; with no data the text is empty and all three are
        /// false.
        /// </summary>
        public string ATCEmergencyRadio
        {
            get
            {
                if ((Aircraft == null) || (Aircraft.AircraftATCInfo == null) ||
                    (Aircraft.AircraftATCInfo.AircraftFrequencyAvailability == null))
                    return "";

                return Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ToString();
            }
        }

        /// <summary>
        /// Each flag searches the radio text for one letter with an ordinal, case-sensitive match,
        /// so a lower-case letter does not count.
        /// </summary>
        public bool UHFRadio
        {
            get
            {
                return (ATCEmergencyRadio.IndexOf("U", StringComparison.Ordinal) >= 0);
            }
        }

        public bool VHFRadio
        {
            get
            {
                return (ATCEmergencyRadio.IndexOf("V", StringComparison.Ordinal) >= 0);
            }
        }

        public bool ELBARadio
        {
            get
            {
                return (ATCEmergencyRadio.IndexOf("E", StringComparison.Ordinal) >= 0);
            }
        }

        /// <summary>
        /// Survival equipment text; the four flags below test it for P, D, M and J, in the same way
        /// the radio flags test theirs.
        /// </summary>
        public string ATCSurvivalEquipment
        {
            get
            {
                if ((Aircraft == null) || (Aircraft.AircraftATCInfo == null) ||
                    (Aircraft.AircraftATCInfo.AircraftSurvivalEquipment == null))
                    return "";

                return Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.ToString();
            }
        }

        public bool PolarSurvivalEquipment
        {
            get
            {
                return (ATCSurvivalEquipment.IndexOf("P", StringComparison.Ordinal) >= 0);
            }
        }

        public bool DessertSurvivalEquipment
        {
            get
            {
                return (ATCSurvivalEquipment.IndexOf("D", StringComparison.Ordinal) >= 0);
            }
        }

        public bool MaritimeSurvivalEquipment
        {
            get
            {
                return (ATCSurvivalEquipment.IndexOf("M", StringComparison.Ordinal) >= 0);
            }
        }

        public bool JungleSurvivalEquipment
        {
            get
            {
                return (ATCSurvivalEquipment.IndexOf("J", StringComparison.Ordinal) >= 0);
            }
        }

        /// <summary>
        /// Life jacket text; the four flags below test it for L, F, U and V. They search only this
        /// text, so the U and V here are independent of UHFRadio and VHFRadio.
        /// </summary>
        public string ATCJackets
        {
            get
            {
                if ((Aircraft == null) || (Aircraft.AircraftATCInfo == null) ||
                    (Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment == null))
                    return "";

                return Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.ToString();
            }
        }

        public bool LightJackets
        {
            get
            {
                return (ATCJackets.IndexOf("L", StringComparison.Ordinal) >= 0);
            }
        }

        public bool FlouresJackets
        {
            get
            {
                return (ATCJackets.IndexOf("F", StringComparison.Ordinal) >= 0);
            }
        }

        public bool UHFJackets
        {
            get
            {
                return (ATCJackets.IndexOf("U", StringComparison.Ordinal) >= 0);
            }
        }

        public bool VHFJackets
        {
            get
            {
                return (ATCJackets.IndexOf("V", StringComparison.Ordinal) >= 0);
            }
        }

        public string ATCDinghiesNumber
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.NumberOfDinghies.ToString();
            }
        }

        public string ATCDinghiesCapacity
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.DinghiesCapacity.ToString();
            }
        }

        /// <summary>
        /// True only when aircraft ATC info exists and reports covered dinghies; DinghieCover below
        /// returns the same value.
        /// </summary>
        public bool ATCDinghiesCover
        {
            get
            {
                return (Aircraft != null && (Aircraft.AircraftATCInfo != null)
                        && (Aircraft.AircraftATCInfo.DinghiesCovered));
            }
        }

        public bool DinghieCover
        {
            get { return ATCDinghiesCover; }
        }

        public string ATCDinghiesColor
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.DinghiesColor;
            }
        }

        public string ATCAircraftColor
        {
            get
            {
                if (Aircraft == null || Aircraft.AircraftATCInfo == null)
                    return "";

                return Aircraft.AircraftATCInfo.AircraftColorAndMarkings;
            }
        }

        public string ATCRemarks
        {
            get
            {
                if ((m_FlightLog.FlightSpecification == null) || (m_FlightLog.FlightSpecification.ATCData == null) ||
                    (m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo == null))
                    return "";

                return m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.Remarks;
            }
        }

        /// <summary>
        /// A null pilot name is turned into an empty string, just as missing ATC data is.
        /// </summary>
        public string PIC
        {
            get
            {
                if ((m_FlightLog != null) && (m_FlightLog.FlightSpecification != null) &&
                    (m_FlightLog.FlightSpecification.ATCData != null) &&
                    (m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo != null))
                {
                    return m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.PilotInComand ?? string.Empty;
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Written by the worker thread after each successful run. The setter raises no change
        /// notification, so a bound viewer sees a new path only when Update raises one.
        /// </summary>
        public string ATCPdfPath { get; set; }

        public bool IsEditableATCInfoExpanded
        {
            get { return m_IsEditableATCInfoExpanded; }
            set
            {
                m_IsEditableATCInfoExpanded = value;
                RaisePropertyChanged(() => IsEditableATCInfoExpanded);
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        /// <summary>
        /// Builds the preview content: a PDF viewer whose data context is this view model and whose
        /// file path property is bound to ATCPdfPath, so each change notification for ATCPdfPath
        /// passes the newest path to the viewer.
        /// </summary>
        public UIElement CreateATCPreviewContent()
        {
            Viewer view = new Viewer();
            view.DataContext = this;

            Binding binding = new Binding();
            binding.Path = new PropertyPath("ATCPdfPath");

            view.SetBinding(Viewer.PDFFilePathProperty, binding);

            return view;
        }

        /// <summary>
        /// Created on first access. The header is a fixed label, content comes from
        /// CreateATCPreviewContent and refresh requests go to RefreshPreview.
        /// </summary>
        public ASPreviewItem PreviewItem
        {
            get
            {
                if (m_ATCPreviewItem == null)
                {
                    m_ATCPreviewItem = new ASPreviewItem
                    {
                        Header = "ATC Sheet", GenerateUIElement = CreateATCPreviewContent,
                        RefreshContent = RefreshPreview
                    };
                }

                return m_ATCPreviewItem;
            }
        }

        /// <summary>
        /// Entry point for a refresh. Inside the lock it either records a pending restart, when a
        /// run is busy, or marks a run busy and starts it. Because the check and the start happen
        /// under one lock, two refreshes cannot both start a run.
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
                StartATCFormGeneration();
            }
        }

        /// <summary>
        /// Starts a new thread on each call. The GUID keeps thread names distinct and the priority
        /// is set to the lowest level. It does not touch the flags; each caller here already has
        /// m_IsGeneratingPdf set to true.
        /// </summary>
        public void StartATCFormGeneration()
        {
            // ReSharper disable once UseObjectOrCollectionInitializer
            var workerThread = new Thread(GenerateATCForm);
            workerThread.Name = "ATCViewModel.StartATCFormGeneration" + Guid.NewGuid();
            workerThread.Priority = ThreadPriority.Lowest;
            workerThread.Start();
        }

        /// <summary>
        /// Runs on the worker thread. On success it hands over to Update with ATCPDFPathChanged and
        /// a null source, and Update chooses between a rerun and clearing the busy flag. Both catch
        /// branches log and go through OnATCFormGenerationFailed, so a failed run still clears the
        /// flag or starts the pending rerun.
        /// </summary>
        public void GenerateATCForm()
        {
            try
            {
                var flightParameters = GenerateATCParameteres();
                m_log.Debug("Starting ATC PDF Generation");
                var pdfPath = m_documentMananger.GenerateATCForm(flightParameters);
                m_log.Debug($"ATC PDF generated at path: {pdfPath}");
                // Set before Update so the path is in place when the change notification is
                // raised; on failure the previous path stays as it was.
                ATCPdfPath = pdfPath;
                this.Update(null, CFlightDataController.ATCPDFPathChanged);
            }
            catch (ASFlightPDFGenerationException ex)
            {
                // PDF generation failures are logged as warnings, and any other exception as a
                // critical error.
                m_log.Warning("Exception during ATC PDF generation", ex);
                OnATCFormGenerationFailed();
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(GetType()).CriticalError(ex.Message, ex);
                OnATCFormGenerationFailed();
            }
        }

        /// <summary>
        /// Failure counterpart of Update's restart logic. A pending refresh starts a new run with
        /// the busy flag still set; otherwise the flag is cleared. No path change notification is
        /// raised here.
        /// </summary>
        private void OnATCFormGenerationFailed()
        {
            lock (m_PDFLock)
            {
                if (m_ShouldRestartPdfGeneration)
                {
                    m_ShouldRestartPdfGeneration = false;
                    StartATCFormGeneration();
                }
                else
                {
                    m_IsGeneratingPdf = false;
                }
            }
        }

        private void RaiseAutoGeneratePDFChanged()
        {
            AutoGeneratePDFStateChanged?.Invoke(this, EventArgs.Empty);
        }


        /// <summary>
        /// Accepts every guide change unconditionally.
        /// </summary>
        public bool CanAcceptGuideChange(FlightPlanningViewBaseClasses.Interface.GuideItemChange guideChange)
        {
            return true;
        }

        /// <summary>
        /// Reports the view model as valid regardless of its data.
        /// </summary>
        public FlightPlanningViewBaseClasses.Validation.ValidationState GetValidationState()
        {
            return FlightPlanningViewBaseClasses.Validation.ValidationState.Valid;
        }

        private bool m_AutoRefreshPDF = false;

        /// <summary>
        /// Setting it raises both the property change and AutoGeneratePDFStateChanged, even when
        /// the value is unchanged.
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
        /// Observer callback that acts only on ATCPDFPathChanged and returns true for every event.
        /// For that event a pending refresh takes priority: a new run starts and the viewer is not
        /// told about the path just produced. Otherwise the busy flag is cleared and ATCPdfPath is
        /// announced.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (raisedEvent.Equals(CFlightDataController.ATCPDFPathChanged))
            {
                lock (m_PDFLock)
                {
                    if (m_ShouldRestartPdfGeneration)
                    {
                        m_ShouldRestartPdfGeneration = false;
                        m_IsGeneratingPdf = true;
                        StartATCFormGeneration();
                    }
                    else
                    {
                        m_IsGeneratingPdf = false;
                        RaisePropertyChanged(() => ATCPdfPath);
                    }
                }
            }

            return true;
        }
    }
}
