/*
 * Prepares each GarneRix session by turning the airport's runways into analysis runways and
 * reading its weather, falling back to fixed defaults when none is available. The airport is
 * marked supported only when both runways and usable conditions have loaded, and the Calculated
 * status is restored for airports the parent lists as calculated before the Crewbriefing upload.
 * Selection and visibility depend on the controller's aircraft and airport support and on a
 * calculating flag held locally. On close, the calculated limits are handed to the parent
 * according to the flight phase and the window label, and Crewbriefing upload is then disallowed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity;
using SelnoTix.Domain.ASRWAnalysis.Entity.Runway_Types;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using CErrorController;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.GarneRix
{
    /// <summary>
    /// GarneRix session. Runways come from the airport and weather from the weather manager,
    /// conditions are read-only, and mass limits are passed to the flight on close.
    /// </summary>
    public class GarneRixRunwayAnalysisSessionViewModel : RunwayAnalysisSessionViewModel
    {
        public GarneRixRunwayAnalysisSessionViewModel(
            RunwayAnalysisViewModel parent, 
            RunwayAnalysisFlightPhase phase, 
            RunwayAnalysisSessionType sessionType) : base(parent, phase, sessionType)
        {
            // Hides the conditions, flap, mass-settings and runway sections so that only the mass
            // limits are shown.
            ConditionsExpanderIsVisible = false;
            FlapSettingsExpanderIsVisible = false;
            ShouldShowMassSettings = false;
            RunwaysExpanderIsExpanded = false;
            RunwaysIsVisible = false;
            ShouldShowMassLimits = true;
        }

        protected override void preloadAirportData(IAirport airport)
        {
            // Without an airport, text and runways are cleared and the support flag is left
            // untouched.
            if (airport == null)
            {
                Text = "";
                Runways = null;
                return;
            }
            loadRunways(airport);
            loadConditions(airport);
            
            r_Log.DebugFormat("AreRunwaysLoaded: {0}, AreConditionsLoaded: {1}", AreRunwaysLoaded(),
                AreConditionsLoaded());
            // This is the only place the class touches AirportIsSupported, and it only ever sets
            // it to true.
            if (AreRunwaysLoaded() && AreConditionsLoaded())
            {
                controller.AirportIsSupported = true;
                // Restores the Calculated status for an airport the parent already recorded as
                // calculated before the upload.
                if (Parent.IsInWasCalculatedBeforeCBUploadList(airport))
                {
                    r_Log.DebugFormat("preloadAirportData: WasCalculatedBeforeCBUpload to true");
                    WasCalculatedBeforeCBUpload = true;
                    SetSessionStatusText();
                }
            }
        }

        private bool AreRunwaysLoaded()
        {
            // An empty runway list counts as not loaded.
            return Runways != null && Runways.Any();
        }

        private bool AreConditionsLoaded()
        {
            // The wind string needs a "/" after its first character: "000/00" passes (index 3),
            // "/05" fails (index 0) and "00005" fails (-1).
            return Pressure != null && !string.IsNullOrEmpty(WindString) && WindString.IndexOf("/", StringComparison.Ordinal) > 0;
        }

        /// <summary>
        /// Differs from ShouldShowAnalysis only in also requiring that no calculation is running.
        /// </summary>
        public override bool CanSelectAnalysis
        {
            get
            {
                if ((Parent.FlightDataController != null) && !IsCalculating && controller.AircraftIsSupported)
                {
                    if ((controller.Airport != null) && controller.AirportIsSupported)
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        public override bool ShouldShowAnalysis
        {
            get
            {
                if ((Parent.FlightDataController != null) && controller.AircraftIsSupported)
                {
                    if ((controller.Airport != null) && controller.AirportIsSupported)
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        protected override void loadRunways(IAirport airport)
        {
            // A missing airport or runway list leaves the current Runways unchanged; otherwise the
            // list is cleared before it is rebuilt.
            if ((airport == null) || (airport.Runways == null))
            {
                return;
            }
            // Clearing first means an exception during the rebuild leaves Runways null, so
            // AreRunwaysLoaded fails and the airport is not marked supported.
            Runways = null;

            try
            {
                var enabledRways = new List<IEAnalysisEnabledRunway>();
                foreach (IRunway runway in airport.Runways)
                {
                    // Each runway becomes an analysis runway built from a point made of its own
                    // fields, the airport, its bearing in degrees and its length converted to
                    // feet.
                    var enabledRw = new EAnalysisEnabledRunway(new EPoint(runway.Id, runway.Position.Latitude, runway.Position.Longitude, runway.FIR, runway.UIR, runway.Identifier, runway.ICAO, runway.MagneticVariationString, runway.Frequency, runway.Name), airport, runway.Bearing.Degree, runway.Length.In(new Feet()));
                    enabledRways.Add(enabledRw);
                }
                Runways = enabledRways;
                // A successful load clears any earlier error and refreshes the status text.
                Error = null;
                SetSessionStatusText();
            }
            catch (Exception e)
            {
                r_Log.CriticalError("An exception occurred while invoking GetLandingPorts function " + e.Message);
                RunwayAnalysisSelections = null;

                string strMessage = "An error occurred while loading data for Runway Analysis. Please see the log file for further information.";
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, strMessage, null);
            }
        }

        protected override void loadConditions(IAirport airport)
        {
            // Without an airport, controller or user, the existing met values are kept.
            if ((airport == null) || (controller == null) || (controller.User == null))
            {
                return;
            }
            EAirportWX airportWxData = AirportWeatherManager.GetInstance().GetWXForAirportICAO(airport.Identifier);

            IEAirportMetCondition metCondition = null;

            // No weather report: use 15 °C, 29.92 inHg and calm wind "000/00", which also passes
            // the AreConditionsLoaded check.
            if (airportWxData == null)
            {
                metCondition = new EAirportMetCondition
                {
                    TemperatureC = 15.0,
                    Pressure = ASPressure.Create<InchMercury>(29.92),
                    WindString = "000/00"
                };
            }
            else
            {
                metCondition = new EAirportMetCondition
                {
                    Pressure = airportWxData.Pressure,
                    TemperatureC = airportWxData.TemperatureC,
                    WindString = airportWxData.WindString
                };
            }
            // Conditions are marked valid whichever source was used; whether a reported wind
            // string passes AreConditionsLoaded is checked separately.
            Temperature = metCondition.TemperatureC;
            Pressure = metCondition.Pressure;
            WindString = metCondition.WindString;
            AreMetConditionsValid = true;
        }

        /// <summary>
        /// The GarneRix report is the flight's takeoff and landing report, which the view model
        /// requests (CreateTLReport); a session fetches none of its own.
        /// </summary>
        public override void FetchReport()
        {
        }

        public override bool CloseIsClickable
        {
            get
            {
                // Close needs a selected runway, no calculation running, and a calculation that
                // completed successfully.
                if ((SelectedRunway != null) && !IsCalculating && CalculationCompletedSuccessfully)
                {
                    return true;
                }
                return false;
            }
        }

        public override bool CancelIsClickable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Backing field for a calculating state kept on this session rather than on the
        /// controller.
        /// </summary>
        private bool m_IsCalculating;

        public override bool IsCalculating
        {
            get { return m_IsCalculating; }
            set
            {
                m_IsCalculating = value;
                RaisePropertyChanged(() => IsCalculating);
                // ShouldShowMetSettings depends on IsCalculating, so its binding is refreshed as
                // well.
                RaisePropertyChanged(() => ShouldShowMetSettings);
            }
        }

        public override void OnClose()
        {
            // Without a flight spec nothing is passed on, and the upload flag and button
            // notifications below are skipped too.
            if ((Parent.FlightDataController == null) || (Parent.FlightDataController.FlightSpec == null))
            {
                return;
            }

            // The takeoff limit is passed for both the Takeoff and the TakeoffLanding phases.
            if ((r_FlightPhase == RunwayAnalysisFlightPhase.Takeoff) ||
                (r_FlightPhase == RunwayAnalysisFlightPhase.TakeoffLanding))
            {
                Parent.UpdateTakeOffMassLimit(CalculatedTakeoffLimit);
            }

            // Landing limits are passed only in the pure Landing phase and are chosen by label
            // text. For example, the label "Alternate 1" becomes "ALTERNATE 1" and updates only if
            // ShouldUpdateLandingMassLimit("ALT1", ...) agrees, while a destination label always
            // updates.
            if ((r_FlightPhase == RunwayAnalysisFlightPhase.Landing) &&
                (Airport != null) && (!string.IsNullOrEmpty(ChildWindowLabel)))
            {
                Parent.FlightDataController.getACMassUnit();

                string sessionID = ChildWindowLabel.ToUpper();
                if (sessionID.Contains("DESTINATION"))
                {
                    Parent.UpdateLandingMassLimit(CalculatedLandingLimit);
                }
                if (sessionID.Contains("ALTERNATE 1") && Parent.FlightDataController.ShouldUpdateLandingMassLimit("ALT1", CalculatedLandingLimit))
                {
                    Parent.UpdateLandingMassLimit(CalculatedLandingLimit);
                }
                if (sessionID.Contains("ALTERNATE 2") && Parent.FlightDataController.ShouldUpdateLandingMassLimit("ALT2", CalculatedLandingLimit))
                {
                    Parent.UpdateLandingMassLimit(CalculatedLandingLimit);
                }

            }
            
            RaisePropertyChanged(() => CloseIsClickable);
            r_Log.Debug("Analysis in progress, but no report is ready. RWAUploadToCBAllowed = false");
            // Every close that gets past the flight-spec check disallows the Crewbriefing upload.
            Parent.RWAUploadToCBAllowed = false;
            RaisePropertyChanged(()=>CancelIsClickable);
        }

        /// <summary>
        /// Gives Calculated, or Error when the airport is missing, if the airport was calculated
        /// before upload; otherwise empty without an airport and "none" with one.
        /// </summary>
        public override void SetSessionStatusText()
        {
            r_Log.DebugFormat("SetSessionStatusText: WasCalculatedBeforeCBUpload: {0}", WasCalculatedBeforeCBUpload);
            if (WasCalculatedBeforeCBUpload)
            {
                Text = sr_Calculated;
                if (Airport == null)
                {
                    Text = sr_Error;
                }
                return;
            }
            Text = (Airport == null) ? "" : sr_None;
        }
        
        
        /// <summary>
        /// The GarneRix view shows no type, TORA, TODA or LDA column headers.
        /// </summary>
        public override string HeaderType
        {
            get
            {
                return "";
            }
        }

        public override string HeaderTORA
        {
            get
            {
                return "";
            }
        }

        public override string HeaderTODA
        {
            get
            {
                return "";
            }
        }

        public override string HeaderLDA
        {
            get
            {
                return "";
            }
        }
        
        public override void OnOpen()
        {
            // With no runway list the selection is left as it is; otherwise the first runway is
            // selected on opening.
            if (Runways == null)
            {
                return;
            }
            SelectedRunway = Runways.First();
        }
        
        public override bool ShouldShowMetSettings
        {
            get
            {
                // Met settings appear only after the status text has been set to Calculated and
                // while no calculation is running.
                if (!IsCalculating && Text == sr_Calculated)
                {
                    return true;
                }
                return false;
            }
        }

        public override bool MetIsReadOnly
        {
            get
            {
                // Conditions come from the weather manager or the defaults and cannot be edited
                // here.
                return true;
            }
        }

        public override string SelectedRunwayText
        {
            get
            {
                // Shows "-" until a runway is selected.
                if (SelectedRunway != null)
                {
                    return @"GarneRix selected runway: " + SelectedRunway.Name;
                }
                return "-";
            }
        }
    }
}
