using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightATCItem18;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Utility;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using Newtonsoft.Json;
using IUser = ASInterfaces.UserInterfaces.IUser;
using FilingFlightLevelUnit = SelnoTix.Domain.ASInterfaces.EntityInterfaces.FilingFlightLevelUnit;
using System.Diagnostics.CodeAnalysis;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public partial class EFlightSpecification : IEFlightSpecification
    {
        public int ReclearanceInFlightFlightlevel
        {
            get => m_ReclearanceInFlightFlightlevel;
            set
            {
                // Equal values return early, so re-assigning the same level raises no change
                // notification.
                if (m_ReclearanceInFlightFlightlevel != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ReclearanceInFlightFlightlevel)))
                    {
                        m_ReclearanceInFlightFlightlevel = value;
                        transaction.Commit();
                    }
            }
        }
        public ASMass ReclearanceInFlightRemainingFuel
        {
            get => m_ReclearanceInFlightRemainingFuel;
            set
            {
                if (m_ReclearanceInFlightRemainingFuel != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ReclearanceInFlightRemainingFuel)))
                    {
                        m_ReclearanceInFlightRemainingFuel = value;
                        transaction.Commit();
                    }
            }
        }
        public List<IERoutePoint> ReclearanceInFlightOriginalFlightRoutePoints { get; set; }
        public IERoutePoint ReclearanceInFlightSelectedDecisionPoint
        {
            get => m_ReclearanceInFlightSelectedDecisionPoint;
            set
            {
                if (m_ReclearanceInFlightSelectedDecisionPoint != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ReclearanceInFlightSelectedDecisionPoint)))
                    {
                        m_ReclearanceInFlightSelectedDecisionPoint = value;
                        transaction.Commit();
                    }
            }
        }
        public PDPPoint PDPPoint
        {
            get => m_PdpPoint;
            set
            {
                // Changing the PDP point invalidates any route computed for the previous point.
                // Both changes are made inside one transaction so that listeners see them
                // together.
                if (m_PdpPoint != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(PDPPoint)))
                    {
                        m_PdpPoint = value;
                        PDPRoute = null;
                        transaction.Commit();
                    }
                }
            }
        }
        public FilingFlightLevelUnit FilingFlightLevelUnit { get; set; }
        /// <summary>
        /// Returns the version of the software that saved this spec.
        /// </summary>
        public string ApplicationVersion { get; set; }
        public IEFlightRules FlightRules
        {
            get => m_FlightRules;
            set
            {
                // This setter always opens a transaction, even when the same rules are assigned
                // again. With a route present it also re-runs the STAR/SID removal.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(FlightRules)))
                {
                    m_FlightRules = value;
                    if (FlightRoute != null)
                    {
                        FlightRoute.FlightRules = m_FlightRules;

                        // When the flight switches IFR to VFR, the arrival is flown VFR, so the
                        // STAR is removed. In the VFR-then-IFR case the SID is removed instead.
                        if (m_FlightRules is IFRThenVFRFlightRule)
                        {
                            FlightRoute.RemoveStar();
                        }

                        if (m_FlightRules is VFRThenIFRFlightRule)
                        {
                            FlightRoute.RemoveSid();
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        public EnrouteTerrainAnalysisResult EnrouteTerrainAnalysisReport
        {
            // This is created lazily, so readers never get null. Assigning null through the setter
            // is undone by the next read, which builds an empty result.
            get
            {
                if (m_EnrouteTerrainAnalysisReport == null) m_EnrouteTerrainAnalysisReport = new EnrouteTerrainAnalysisResult();
                return m_EnrouteTerrainAnalysisReport;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(EnrouteTerrainAnalysisReport)))
                {
                    m_EnrouteTerrainAnalysisReport = value;
                    transaction.Commit();
                }
            }
        }
        public ASMass NextLegFuel { get; set; }

        public bool ForceFilingFlightLevelUnit { get; set; }

        /// <summary>
        /// Dispatcher supplied Schedule time of arrival IF available, otherwise the model always assumes this to equal DefaultScheduleTimeOfArrival for 01/01/1900.
        /// if this is a case and the system tried to (re)calculate the schedule time of arrival, then the EstimatedArrivalTime is used
        /// </summary>
        public DateTime ScheduledTimeOfArrival
        {
            // This setter bypasses the transaction, so changing the scheduled arrival notifies no
            // listeners.
            get => m_ScheduledTimeOfArrival;
            set => m_ScheduledTimeOfArrival = value;
        }

        /// <summary>
        /// An explicitly set value (anything other than default(DateTime)) always wins. Without
        /// one, the arrival time is departure plus route time, or the scheduled arrival when no
        /// route or route time exists. For example, a departure at 10:00 with a RouteTime of 5400 s
        /// gives 11:30.
        /// </summary>
        public DateTime EstimatedArrivalTime
        {
            get
            {
                if (m_EstimatedArrivalTime != default(DateTime)) return m_EstimatedArrivalTime;
                if (FlightRoute == null || FlightRoute.RouteTime == null) return ScheduledTimeOfArrival;
                return DepartureTime.AddSeconds(FlightRoute.RouteTime.In(new Second()));
            }
            set => m_EstimatedArrivalTime = value;
        }

        /// <summary>
        /// Both 01/01/0001 (default(DateTime)) and 01/01/1900 (default plus 1899 years) count as
        /// "no scheduled arrival". Only the date part is compared, so any time of day on those
        /// dates is also treated as unset.
        /// </summary>
        public bool HasScheduledTimeOFArrival()
        {
            var hasScheduledTimeOFArrival = false;
            if (ScheduledTimeOfArrival.Date != default(DateTime).Date &&
                ScheduledTimeOfArrival.Date != default(DateTime).Date.AddYears(1899))
            {
                hasScheduledTimeOFArrival = true;
            }

            return hasScheduledTimeOFArrival;
        }

        public bool IncludeEETInATCRemarks
        {
            get => m_IncludeEETInATCRemarks;
            set
            {
                // A transaction is opened even when the value is unchanged, so every assignment
                // notifies listeners.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(IncludeEETInATCRemarks)))
                {
                    m_IncludeEETInATCRemarks = value;
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Should a TOW Placeholder be inserted into the ATC Remarks.
        /// If set to false the system will try and find the TOW in the ATCRemarks
        /// </summary>
        public bool InsertTOW_PLACEHOLDERInATCRemarks
        {
            // Set without a transaction, so this change is not reported to listeners.
            get => m_InsertTOW_PLACEHOLDERInATCRemarks;
            set => m_InsertTOW_PLACEHOLDERInATCRemarks = value;
        }

        /// <summary>
        /// when fuel checks are disabled, the route calculator uses the clean method to perform runway calculations:
        /// <list type="bullet">
        /// <item><description>uses engine out performance on the take off runway calculations;</description></item>
        /// <item><description>minimum climb rate on the SID restrictions; and</description></item>
        /// <item><description>uses two engine inoperative cruise performance</description></item>
        /// </list>
        /// </summary>
        public bool DisableFuelChecks
        {
            get => m_DisableFuelChecks;
            set
            {
                if (m_DisableFuelChecks != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(DisableFuelChecks)))
                    {
                        m_DisableFuelChecks = value;
                        transaction.Commit();
                    }
            }
        }

        /// <summary>
        /// This policy is used to control the frequency of fuel checks in the planning tool.
        /// This is not a flight policy that should be uploaded to the MAE or any other flight planning system.
        /// </summary>
        public string FuelCheckAtLeastEvery
        {
            get => m_FuelCheckAtLeastEvery;
            set
            {
                if (m_FuelCheckAtLeastEvery != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(FuelCheckAtLeastEvery)))
                    {
                        m_FuelCheckAtLeastEvery = value;
                        transaction.Commit();
                    }
            }
        }

        /// <summary>
        /// There are three fuel calculation methodologies:
        /// <list type="bullet">
        /// <item><description>Non JAR  - a generally more conservative method as it makes no use of any fuel policies provided by the airline</description></item>
        /// <item><description>Airline Specific JAR - based off jar weights and thrust per engine based on the configuration in the aircraft file</description></item>
        /// <item><description> Default JAR - based off the default airbus weights and thrust per engine based on the aircraft type</description></item>
        /// </list>
        /// </summary>
        public bool UseNONJARCalculation
        {
            get => m_UseNONJARCalculation;
            set
            {
                if (m_UseNONJARCalculation != value)
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(UseNONJARCalculation)))
                    {
                        m_UseNONJARCalculation = value;
                        transaction.Commit();
                    }
            }
        }
        public ECrewMember Dispatcher
        {
            get => m_Dispatcher;
            set
            {
                // There is no equality check here, so re-assigning the same dispatcher still
                // raises a change.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(Dispatcher)))
                {
                    m_Dispatcher = value;
                    transaction.Commit();
                }
            }
        }
        public string OfpFreeTextPart1
        {
            get => m_OfpFreetext1;
            set
            {
                // The transaction is named after the backing field "OfpFreetext1" rather than the
                // property name. Listeners matching on the property name will not see this change.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "OfpFreetext1"))
                {
                    m_OfpFreetext1 = value;
                    transaction.Commit();
                }
            }
        }
        public string OfpFreeTextPart2
        {
            get => m_OfpFreetext2;
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "OfpFreetext2"))
                {
                    m_OfpFreetext2 = value;
                    transaction.Commit();
                }
            }
        }
        public string OfpFreeTextPart3
        {
            get => m_OfpFreetext3;
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "OfpFreetext3"))
                {
                    m_OfpFreetext3 = value;
                    transaction.Commit();
                }
            }
        }

        public IUser User
        {
            get => m_user;
            set
            {
                // User changes are reported in the MetaData group, not the default group, so
                // listeners that filter on aircraft or default data ignore them.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, nameof(User)))
                {
                    m_user = value;
                    transaction.Commit();
                }
            }
        }
        public IEAircraftState AircraftState
        {
            get => m_AircraftState;
            set
            {

                if (m_AircraftState != value)
                {
                    // The transaction reports both AircraftState and Aircraft as changed, because
                    // Aircraft is derived from the state.
                    using (var transaction = new ASPropertyAutoTransaction(this, EFlightDataChangedGroups.AircraftData, nameof(AircraftState), nameof(Aircraft)))
                    {
                        var doDefaultValuesInitialisation = false;

                        // Defaults are reloaded when there was no previous state, or when both
                        // states are set but point at different aircraft. Swapping to another
                        // state for the same aircraft keeps the current settings. Clearing to null
                        // (value null, old state set) does not trigger reinitialisation.
                        if (m_AircraftState != null && value != null && m_AircraftState.Aircraft != value.Aircraft || m_AircraftState == null)  // check whether it's a new aircraft state
                        {
                            doDefaultValuesInitialisation = true;
                        }

                        // The outgoing state is detached from this spec's transaction controller
                        // before it is replaced, so later edits to it are no longer recorded
                        // against this flight.
                        if (m_AircraftState != null)
                        {
                            // set the transaction controller to null of the old one
                            m_AircraftState.TransactionController = null;
                        }

                        // check whether new object is an aircraft state
                        m_AircraftState = value as EAircraftState;

                        // Only an EAircraftState is kept. Any other IEAircraftState implementation
                        // is stored as null and goes through the else branch below, as if the
                        // state had been cleared.
                        if (m_AircraftState != null)
                        {
                            // initialise transactioncontroller
                            m_AircraftState.TransactionController = TransactionController;

                            // initialize
                            if (doDefaultValuesInitialisation) initialiseDefaultValuesFromAircraft();

                            // These run after the default initialisation so that a previously kept
                            // flight number, callsign and fuel policy win over the aircraft's
                            // defaults.
                            UpdateFLTNumber();
                            UpdateATCCallsign();
                            UpdateFuelPolicy();
                        }
                        else
                        {
                            // With no aircraft state, the flight number and item 18 data are reset
                            // because they would otherwise refer to the removed aircraft.
                            FLTNumber = "";
                            ATCOtherInfoItem18 = new EFlightATCItem18();
                        }
                        transaction.Commit();
                    }
                    // This runs after the transaction has been committed and disposed, so the
                    // performance report sees the final committed values. It runs only when the
                    // state actually changed.
                    PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, PerformanceReportFlightSpecDetails);
                }

            }
        }

        /// <summary>
        /// The order of precedence is: an existing flight number is kept, then the one remembered
        /// in m_OldFLTNumber, then the aircraft's ATC ident. The ident is taken only when the whole
        /// ATCInfo chain down to OtherInfo is non-null. Otherwise the number stays empty.
        /// </summary>
        private void UpdateFLTNumber()
        {
            if (string.IsNullOrEmpty(FLTNumber))
            {
                if (!string.IsNullOrEmpty(m_OldFLTNumber))
                {
                    FLTNumber = m_OldFLTNumber;
                }
                else
                {
                    if (m_AircraftState is not null
                        && m_AircraftState.Aircraft is not null
                        && m_AircraftState.Aircraft.AsEF().ATCInfo is not null
                        && m_AircraftState.Aircraft.AsEF().ATCInfo.OtherInfo is not null)
                        FLTNumber = m_AircraftState.Aircraft.AsEF().ATCInfo.Ident;
                }
            }
        }

        /// <summary>
        /// The callsign is restored only from a non-empty remembered value. An empty one leaves the
        /// current ATCCallsign untouched.
        /// </summary>
        private void UpdateATCCallsign()
        {
            if (!string.IsNullOrEmpty(m_OldATCCallsign))
            {
                ATCCallsign = m_OldATCCallsign;
            }
        }

        /// <summary>
        /// A null remembered policy leaves FuelPolicy as set by the aircraft initialisation.
        /// </summary>
        private void UpdateFuelPolicy()
        {
            if (m_OldFuelPolicy is not null)
            {
                FuelPolicy = m_OldFuelPolicy;
            }
        }

        /// <summary>
        /// Returns the reference to the aircraft on the aircraft state. 
        /// For example, this will refer to a specific piece of equipment if the aircraft state is an actual aircraft state.
        /// This will refer to the generic if the aircraft state is a placeholder aircraft state.
        /// </summary>
        public IEAircraft Aircraft => m_AircraftState?.Aircraft.AsEF();

        public EFlightLevelOptimizationSpecification FlightLevelOptimizationSpecification
        {
            get;
            set;
        }

        /// <summary>
        /// The EAircraftType.
        /// </summary>
        public IEAircraftType AircraftType
        {
            get
            {
                // Returns null when there is no aircraft, so callers must handle a missing type.
                if (Aircraft == null) return null;
                return Aircraft.Type.AsEF();
            }
        }

        /// <summary>
        /// Percentage aircraft speed deviation to be used for this flight
        /// 0 (default)
        /// else
        /// ] - 100 ; + inf [
        /// </summary>
        public double AircraftSpeedDeviation
        {
            get;
            set;
        }

        /// <summary>
        /// Percentage aircraft fuel burn deviation to be used for this flight
        /// 0 (default)
        /// else
        /// ] - 100 ; + inf [
        /// </summary>
        public double AircraftFuelBurnDeviation
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the dry operating mass of the aircraft. This is a single return value to address the modelling of weights when multiple weights are assigned to an aircraft by version. This includes OEW and NOAS.
        /// </summary>
        public ASMass AircraftDryOperatingMass
        {
            get
            {
                // With no aircraft state the mass is 0 lb rather than null, so mass arithmetic
                // downstream does not need a null check.
                if (AircraftState == null)
                    return ASMass.Create<Pound>(0.0);

                // The value depends on SelectedLoadType, so it changes when the load type changes
                // even if the aircraft does not.
                return AircraftState.GetDryOperationMass(SelectedLoadType);
            }
        }

        /// <summary>
        /// use aircraft dry operating mass if any otherwise aircraft default value
        /// </summary>
        public ASMass DryOperatingMass
        {
            // A user-specified mass overrides the aircraft value only when it is greater than
            // zero. Assigning zero or null therefore falls back to the aircraft's dry operating
            // mass.
            get
            {
                ASMass oew = AircraftDryOperatingMass;

                if (DryOperatingMassUserSpecified != null && DryOperatingMassUserSpecified.BaseValue > 0)
                    oew = DryOperatingMassUserSpecified;

                return oew;
            }
        }

        public ASMass DryOperatingMassUserSpecified
        {
            get => m_DryOperatingMassUserSpecified;
            set
            {
                // Changes are reported in the AircraftData group together with other mass data.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData, nameof(DryOperatingMassUserSpecified)))
                {
                    m_DryOperatingMassUserSpecified = value;
                    transaction.Commit();
                }
            }
        }


        /// <summary>
        /// The TakeOffMassLimit is the minimum of:
        /// 1. TakeOffMassLimitUserSpecified: user specified according to current conditions (weather, penalities due to MEL, ...)  (given the MassUnit of the aircraft configuration file)
        /// 2. TakeOffMassLimitStructural: structural take off weight taking max alternate fuel into account (given the MassUnit of the aircraft configuration file)
        /// 3. TakeOffMassLimitACConfig: take off weight limitation specified in the aircraft configuration file (given the MassUnit of the aircraft configuration file)
        /// </summary>
        public ASMass TakeOffMassLimit
        {
            // The result is the smallest of the available limits, starting from the structural
            // one. The user-specified and enroute-terrain limits are applied only when they are
            // greater than zero, so a zero means "not set". The AC config, MEL and runway limits
            // are applied whenever they are non-null, and a zero there would make the limit zero.
            // For example, structural 80 t, user 78 t, runway 79 t gives 78 t. If
            // TakeOffMassLimitStructural is null, the comparisons depend on ASMass operator
            // handling of null.
            get
            {
                ASMass takeOffMassLimit = TakeOffMassLimitStructural;

                if (TakeOffMassLimitUserSpecified != null && TakeOffMassLimitUserSpecified.BaseValue > 0 && takeOffMassLimit > TakeOffMassLimitUserSpecified)
                    takeOffMassLimit = TakeOffMassLimitUserSpecified;

                if (TakeOffMassLimitACConfig != null && takeOffMassLimit > TakeOffMassLimitACConfig)
                    takeOffMassLimit = TakeOffMassLimitACConfig;

                if (TakeOffMassLimitMel != null && takeOffMassLimit > TakeOffMassLimitMel)
                    takeOffMassLimit = TakeOffMassLimitMel;

                if (TakeOffMassLimitRunwayAnalysis != null && takeOffMassLimit > TakeOffMassLimitRunwayAnalysis)
                    takeOffMassLimit = TakeOffMassLimitRunwayAnalysis;

                if (TakeOffMassLimitEnrouteTerrainAnalysis != null && TakeOffMassLimitEnrouteTerrainAnalysis.BaseValue > 0 && takeOffMassLimit > TakeOffMassLimitEnrouteTerrainAnalysis)
                    takeOffMassLimit = TakeOffMassLimitEnrouteTerrainAnalysis;
                
                return takeOffMassLimit;
            }
        }

        public ASMass TakeOffMassLimitUserSpecified
        {
            get => m_TakeOffMassLimitUserSpecified;
            set
            {
                // There is no equality check here, so every assignment, including the same value,
                // notifies listeners.
                using (var transaction = new ASPropertyAutoTransaction(this, nameof(TakeOffMassLimitUserSpecified)))
                {
                    m_TakeOffMassLimitUserSpecified = value;
                    transaction.Commit();
                }
            }
        }

        public ASMass TakeOffMassLimitStructural { get; set; }
        public ASMass TakeOffMassLimitACConfig { get; set; }
        public ASMass TakeOffMassLimitMel { get; set; }
        public ASMass TakeOffMassLimitRunwayAnalysis
        {
            get => m_TakeOffMassLimitRunwayAnalysis;
            set
            {
                // Assigning the same value, or null over null, returns without opening a
                // transaction, so repeated runway-analysis results do not notify listeners.
                if ((m_TakeOffMassLimitRunwayAnalysis == null) && (value == null))
                    return;
                else if ((m_TakeOffMassLimitRunwayAnalysis != null) && m_TakeOffMassLimitRunwayAnalysis.Equals(value))
                    return;

                using (var transaction = new ASPropertyAutoTransaction(this, nameof(TakeOffMassLimitRunwayAnalysis)))
                {
                    m_TakeOffMassLimitRunwayAnalysis = value;
                    transaction.Commit();
                }
            }
        }
        public ASMass TakeOffMassLimitEnrouteTerrainAnalysis { get; set; }
        public ASMass TakeOffMassLimitCBUploaded
        {
            get;
            set;
        }
        public ASMass CalculatedTakeOffMassLimit
        {
            get;
            set;
        }

        public ASMass LandingMassLimit
        {
            // This follows the same minimum rule as TakeOffMassLimit: the user value is ignored
            // when it is zero or less, while AC config, MEL and runway analysis apply whenever
            // they are non-null. There is no terrain-analysis limit for landing.
            get
            {
                ASMass landingMassLimit = LandingMassLimitStructural;

                if (LandingMassLimitUserSpecified != null && LandingMassLimitUserSpecified.BaseValue > 0 && landingMassLimit > LandingMassLimitUserSpecified)
                    landingMassLimit = LandingMassLimitUserSpecified;

                if (LandingMassLimitACConfig != null && landingMassLimit > LandingMassLimitACConfig)
                    landingMassLimit = LandingMassLimitACConfig;

                if (LandingMassLimitMel != null && landingMassLimit > LandingMassLimitMel)
                    landingMassLimit = LandingMassLimitMel;

                if (LandingMassLimitRunwayAnalysis != null && landingMassLimit > LandingMassLimitRunwayAnalysis)
                    landingMassLimit = LandingMassLimitRunwayAnalysis;

                return landingMassLimit;
            }
        }

        public ASMass LandingMassLimitUserSpecified
        {
            get => m_LandingMassLimitUserSpecified;
            set
            {
                using (var transaction = new ASPropertyAutoTransaction(this, nameof(LandingMassLimitUserSpecified)))
                {
                    m_LandingMassLimitUserSpecified = value;
                    transaction.Commit();
                }
            }
        }

        public ASMass LandingMassLimitStructural { get; set; }
        public ASMass LandingMassLimitACConfig { get; set; }
        public ASMass LandingMassLimitMel { get; set; }
        public ASMass LandingMassLimitRunwayAnalysis
        {
            get => m_LandingMassLimitRunwayAnalysis;
            set
            {
                // The same no-op rule as the take-off runway limit applies: equal or null-to-null
                // assignments raise no change.
                if ((m_LandingMassLimitRunwayAnalysis == null) && (value == null))
                    return;
                else if ((m_LandingMassLimitRunwayAnalysis != null) && m_LandingMassLimitRunwayAnalysis.Equals(value))
                    return;

                using (var transaction = new ASPropertyAutoTransaction(this, nameof(LandingMassLimitRunwayAnalysis)))
                {
                    m_LandingMassLimitRunwayAnalysis = value;
                    transaction.Commit();
                }
            }
        }
        public ASMass LandingMassLimitCBUploaded { get; set; }
        public ASMass CalculatedLandingMassLimit { get; set; }

        /// <summary>
        /// Last estimated calculated landing mass of the aircraft at the erod. 
        /// </summary>
        public ASMass LastCalculatedLandingMass { get; set; }

        /// <summary>
        /// The DepartureTime timespan here is used for normalized representation only.
        /// </summary>
        public TimeSpan TimeOfDay => m_DepartureTime.TimeOfDay;


        /// <summary>
        /// The departure time of the flight
        /// </summary>
        public DateTime DepartureTime
        {
            get => m_DepartureTime;
            set
            {
                // The departure time is pushed to the destination route controller inside the
                // transaction, so route times are updated before listeners are notified.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, ASDataChangedGroup.DefaultGroup, nameof(DepartureTime)))
                {
                    m_DepartureTime = value;
                    if (DestinationFlightRouteController != null)                                                                // can be null when this property is initialised from the map
                        DestinationFlightRouteController?.SetDepartureTime(value);
                    transaction.Commit();
                }

                // The performance report is updated after the commit, on every assignment,
                // including when the value is unchanged.
                PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, PerformanceReportFlightSpecDetails);
            }
        }
    }
}
