/*
 * Part of the flight data controller that turns calculation results into state on the flight
 * specification and announces changes to listeners. A counter brackets blocking calculations: each
 * RaiseCalculationStarted must be matched by one RaiseCalculationEnded or RaiseCalculationError,
 * and only the last one out raises the end or error event. After a flight log is produced,
 * RaiseFlightLogChangedEvent rebuilds the ATC item 18 remarks inside one property transaction,
 * refreshes MEL data and OAT checks, starts the follow-up single-engine and grid MORA
 * calculations, and only then notifies observers. Fuel rules and fuel policies go through manager
 * and matcher objects rather than being set directly, and the sorted fuel rule list is cached in
 * fuelRules until UpdateFuelRules rebuilds it.
 */
namespace SelnoTix.Controller.FlightDataController
{
    using SelnoTix.Controller.DataController;
    using SelnoTix.Controller.FlightDataController.EventArgClasses;
    using SelnoTix.Controller.FlightDataController.MinimumEquipmentList;
    using SelnoTix.Domain.Aircraft;
    using SelnoTix.Domain.ASFlight;
    using SelnoTix.Domain.ASFlight.Entity;
    using SelnoTix.Domain.ASFlight.Entity.FlightCalculation;
    using SelnoTix.Domain.ASFlight.FlightCalculation;
    using SelnoTix.Domain.ASFlight.FlightLog;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.NavigationDatabase;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
    using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
    using SelnoTix.Utility;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASUnits;
    using SelnoTix.Utility.ASUnits.Length;
    using ASRaimPrediction;
    using CErrorController;
    using ConfigurationUtilities;
    using NavLookup;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    
    public partial class CFlightDataController : CThreadedDataController, IObserver, INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, INotifyPropertyChanged, IFlightDataController
    {
        /// <summary>
        /// Returns the standard via/not-via entries for the given specification, or an empty list
        /// when loading is switched off or fails.
        /// </summary>
        public IEnumerable<IEViaNotVia> GetViaNotViaData(SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification flightSpec)
        {
            try
            {
                // m_ViaNotViaAvailable works as a latch: after one failure it is cleared below,
                // and later calls return an empty list without asking the manager again. Nothing
                // in this file sets it back.
                if (m_ViaNotViaAvailable)
                {
                    return base.ViaNotViaManager.GetStandardViaNotVia(flightSpec);
                }

                return new List<IEViaNotVia>();
            }
            catch (Exception e)
            {
                m_log.Warning("Exception while loading standard Via/NotVia data", e);
                // The message carries the UniqueId of the FlightSpec property, not of the
                // flightSpec argument; the null-conditional lets the warning go out with a null id
                // when no specification is loaded.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, ErrorStrings.WARN_ERROR_LOADING_VIANOTVIA, FlightSpec?.UniqueId);
                m_ViaNotViaAvailable = false;
                return new List<IEViaNotVia>();
            }
        }
        /// <summary>
        /// Returns the generated PDF path, or null in three cases: the document manager refuses the
        /// current FlightLog, the route has no total flight cost, or generation throws.
        /// m_RouteAnalysisPDFPath is only overwritten on success, so a failure leaves the earlier
        /// path in place.
        /// </summary>
        public string UpdateRouteAnalysisPDF()
        {
            if (m_documentMananger.CanGenerateRouteAnalysis(FlightLog))
            {
                // Overflight cost data is a precondition, so the manager is never called for a
                // route without it, and the user gets a specific warning instead.
                if (FlightSpec.FlightRoute.RouteTotalFlightCost == null)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, ErrorStrings.WARN_ERROR_GENERATING_ROUTE_ANALYSIS_NO_OVERFLIGHT_COST_DATA, FlightSpec?.UniqueId);
                    return null;
                }
                try
                {
                    m_RouteAnalysisPDFPath = m_documentMananger.GenerateRouteAnalysis(FlightLog, FlightSpec);
                    return m_RouteAnalysisPDFPath;
                }
                catch (Exception e)
                {
                    m_log.Warning("Error in route analysis PDF generation", e);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Error during generation of Route Analysis", FlightSpec?.UniqueId);
                }
            }

            return null;
        }
        /// <summary>
        /// Storage hook behind the FlightLog setter. This version only stores the value and always
        /// reports success; overrides can add work or return false.
        /// </summary>
        protected virtual bool setFlightLog(EFlightLog newValue)
        {
            m_FlightLog = newValue;
            return true;
        }
        /// <summary>
        /// Runs a STANDARD calculation on the current route when a calculator exists and the flight
        /// is valid. The result is cast with as, so a log that is not an EFlightLog is stored as
        /// null. Exceptions are logged and swallowed, leaving FlightLog unchanged.
        /// </summary>
        public virtual void CalculateFlightLog()
        {
            try
            {
                if (FlightCalculator != null)
                {
                    if (IsFlightValid())
                        FlightLog = m_FlightCalculator.Instance.CalculateFlightLog(FlightSpec, FlightSpec.FlightRoute, EFlightCalculationType.STANDARD) as EFlightLog;
                }
            }
            catch (Exception e)
            {
                m_log.Warning("Error while calculating flight log", e);
            }
        }
        /// <summary>
        /// A flight log can only be calculated for a specification that exists and reports itself
        /// valid.
        /// </summary>
        protected virtual bool canPerformFlightlogCalculation()
        {
            if (FlightSpec == null)
                return false;
            if (!FlightSpec.IsValid)
                return false;
            return true;
        }
        protected virtual void ResetTaxi()
        {
            if (FlightSpec == null)
                return;
            FlightSpec.TaxiSpecification = null;
        }
        protected virtual void resetFuelPolicy()
        {
            if (FlightSpec != null)
                FlightSpec.FuelPolicy = null;
        }
        /// <summary>
        /// Needs a non-null FlightSpec. The flight number is taken from the aircraft ATC ident only
        /// when it is empty or whitespace, so a number the user typed is kept. The ATC callsign,
        /// however, is recomputed on every call.
        /// </summary>
        protected virtual void updateFLTNumber()
        {
            if (string.IsNullOrWhiteSpace(FlightSpec.FLTNumber) && FlightSpec.Aircraft != null && FlightSpec.Aircraft.ATCInfo != null && !string.IsNullOrWhiteSpace(FlightSpec.Aircraft.ATCInfo.Ident))
                FlightSpec.FLTNumber = FlightSpec.Aircraft.ATCInfo.Ident;
            FlightSpec.ATCCallsign = ATCCallsignManager.GetATCCallsign(CreateAtcCallSignSpecification(), false);
        }
        /// <summary>
        /// Clamps the flight levels for the main leg and the two alternate legs, storing each with
        /// the MEL source. melSpecUpdated starts true when the MEL update is not wanted, so
        /// UpdateMelSpecification is skipped entirely; otherwise it runs at most once, just before
        /// the first leg whose two airports are both set. Example: with departure, destination,
        /// ALT1 and ALT2 all set, the MEL update happens in the first block and the other two
        /// blocks skip it.
        /// </summary>
        protected virtual void UpdateFlightlevel(bool updateMelSpecification = true)
        {
            var melSpecUpdated = !updateMelSpecification;
            if (FlightSpec != null && Aircraft != null)
            {
                if (DepartureAirport != null && DestinationAirport != null)
                {
                    if (!melSpecUpdated)
                    {
                        melSpecUpdated = true;
                        UpdateMelSpecification();
                    }
                    // The calculator receives the level currently on the specification and returns
                    // the level that is allowed; that result replaces it even when the two are
                    // equal.
                    var validFL = MFlightLevelCalculator.CalculateFlightLevel(
                        FlightSpec,
                        DepartureAirport,
                        DestinationAirport,
                        FlightSpec.Flightlevel);

                    FlightSpec.SetFlightLevel(validFL, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.MEL);
                }
                if (DestinationAirport != null && ALT1 != null)
                {
                    if (!melSpecUpdated)
                    {
                        melSpecUpdated = true;
                        UpdateMelSpecification();
                    }
                    var validFL = MFlightLevelCalculator.CalculateFlightLevel(
                        FlightSpec,
                        DestinationAirport,
                        ALT1,
                        FlightSpec.FlightlevelAlt1);

                    FlightSpec.SetFlightLevelAlt1(validFL, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.MEL);
                }
                if (DestinationAirport != null && ALT2 != null)
                {
                    if (!melSpecUpdated)
                    {
                        melSpecUpdated = true;
                        UpdateMelSpecification();
                    }
                    // The second alternate leg is measured from the destination, except under the
                    // non-JAR calculation, where it starts at ALT1.
                    var altRef = DestinationAirport;
                    if (FlightSpec.UseNONJARCalculation)
                        altRef = ALT1;

                    var validFL = MFlightLevelCalculator.CalculateFlightLevel(
                        FlightSpec,
                        altRef,
                        ALT2,
                        FlightSpec.FlightlevelAlt2);

                    FlightSpec.SetFlightLevelAlt2(validFL, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.MEL);
                }
            }
        }
        /// <summary>
        /// Refreshes the MEL specification, then checks the requested level against its maximum, if
        /// one is set. Example: with a maximum of 250, asking for 310 flags MaxFlightLevelAdjusted,
        /// sends the MEL warnings and returns false; asking for 250 returns true, because only a
        /// strictly greater level is rejected. With no maximum the result is always true.
        /// </summary>
        public bool ValidateMelFlightLevel(int flightLevel)
        {
            MinimumEquipmentListHandler.UpdateMelSpecification(FlightSpec, false);
            if (FlightSpec.MelSpecification != null && FlightSpec.MelSpecification.MaxFlightLevel != null && FlightSpec.MelSpecification.MaxFlightLevel.Value.HasValue)
            {
                if (flightLevel > FlightSpec.MelSpecification.MaxFlightLevel.Value.Value)
                {
                    FlightSpec.MelSpecification.MaxFlightLevelAdjusted = true;
                    MinimumEquipmentListHandler.SendWarnings(FlightSpec);
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Only positive passenger counts go through the MEL adjustment; zero or negative counts
        /// are left as they are.
        /// </summary>
        protected virtual void UpdatePax(bool updateMelSpecification = true)
        {
            if (TotalPax > 0)
            {
                TotalPax = CalculatePaxWithMel(TotalPax, updateMelSpecification);
            }
        }
        private void UpdateFuelStatistics()
        {
            FuelStatisticsManager.Recalculate(FlightSpec);
        }

        #region Changed Events
        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged(string info)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }
        private bool SuppressFlightSpecChangedEvents { get; set; }
        #endregion
        #region Fuel Rule
        /// <summary>
        /// Yields the aircraft structure only when it is actually an EStructure; a missing state, a
        /// missing structure or another structure type all give null.
        /// </summary>
        protected virtual EStructure aircraftStructure
        {
            get
            {
                if (AircraftState == null || AircraftState.Structure == null)
                    return null;
                if (AircraftState.Structure as EStructure == null)
                    return null;
                return AircraftState.Structure as EStructure;
            }
        }

        /// <summary>
        /// The setter never assigns FlightSpec.FuelRule itself: it hands the rule and all user
        /// override flags to FuelRulesManager.Recalculate, so what ends up on the specification is
        /// decided there. The override reset runs afterwards and compares against that result.
        /// </summary>
        public IEFuelRule CurrentFuelRule
        {
            get { return FlightSpec.FuelRule; }
            set
            {
                FuelRulesManager.Recalculate(FlightSpec, value, HasUserOverriddenFuelRule, HasUserOverriddenReserveFuel, HasUserOverriddenHoldingFuel, HasUserOverriddenHoldingFuelMinuttes);
                ResetHasUserOverriddenFuelRule(value);
            }
        }
        /// <summary>
        /// Resets the has overwritten fuel rule.
        /// Note this is a second way to reset the flag.
        /// </summary>
        private void ResetHasUserOverriddenFuelRule(IEFuelRule newFuelRule)
        {
            // The override flag is cleared only when all of these hold: it is set, a rule is
            // already on the specification, a new rule is given, and their RuleName values differ.
            // A null on either side leaves the flag untouched.
            if (this.HasUserOverriddenFuelRule
                && FlightSpec.FuelRule != null
                && newFuelRule != null
                && !FlightSpec.FuelRule.RuleName.Equals(newFuelRule.RuleName))
            {
                this.HasUserOverriddenFuelRule = false;
            }
        }
        private void UpdateFuelRules()
        {
            // Assigning the property to itself runs the setter, so the manager recalculates with
            // the current rule; the cached list is then rebuilt so that FuelRules reflects the
            // current specification.
            CurrentFuelRule = CurrentFuelRule; //Tiggers the system to reset everything
            fuelRules = FuelRulesManager.GetFuelRules(FlightSpec).Values.OrderBy(x => x.RuleName);
        }
        /// <summary>
        /// Changed to read-only and using manager for getting fuel rules
        /// </summary>
        public IEnumerable<IEFuelRule> FuelRules
        {
            // Lazily fills the fuelRules cache on first read and returns the same sequence until
            // UpdateFuelRules replaces it. Rules are ordered by RuleName with the default string
            // comparer.
            get
            {
                return fuelRules = fuelRules ?? FuelRulesManager
                .GetFuelRules(FlightSpec)
                .Values
                .OrderBy(x => x.RuleName);
            }
        }
        #endregion
        public bool HasUserOverridenFuelPolicy { get { return hasUserOverridenFuelPolicy; } set { hasUserOverridenFuelPolicy = value; } }
        public bool HasUserOverridenEETInATCRemarks { get { return hasUserOverridenEETInATCRemarks; } set { hasUserOverridenEETInATCRemarks = value; } }
        /// <summary>
        /// Asks the matcher for the policy that fits the current specification without applying it;
        /// null when no matcher has been created.
        /// </summary>
        public EFuelPolicy StandardFuelPolicy
        {
            get
            {
                if (m_defaultFuelPolicyMatcher != null)
                    return m_defaultFuelPolicyMatcher.GetFuelPolicyFor(FlightSpec);
                return null;
            }
        }

        /// <summary>
        /// Builds a matcher from the standard fuel policies in the repository for the user's
        /// current account location, keeping only EFuelPolicySpecification entries. If the load
        /// exception is thrown, the failure is logged and reported, and a no-op matcher is returned
        /// so callers still get a usable object. Other exception types are not caught here.
        /// </summary>
        private IEFuelPolicyMatcher createFuelPolicyMatcher()
        {
            try
            {
                return new EFuelPolicyMatcher(
                    ASConfiguration.EApplication
                                .UserInstance(User)
                                .StandardFuelPolicyManager
                                .GetRepository(new MSharedCorporateLocation(User.CurrentAccount))
                                .OfType<EFuelPolicySpecification>()
                                .ToList());
            }
            catch (ASFlightFuelSpecificationLoadException ex)
            {
                var error = ErrorStrings.WARN_STANDARD_FUEL_POLICY_LOAD_FAILED;
                ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).Warning(error, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, error, FlightSpec?.UniqueId);
                return new ENoOpFuelPolicyMatcher();
            }
        }

        /// <summary>
        /// Applies the matched policy or, when nothing matches, clears the policy through
        /// resetFuelPolicy. Without a matcher nothing changes. If matching throws, the error is
        /// logged and reported, and the previous policy stays.
        /// </summary>
        private void setDefaultFuelPolicy()
        {
            if (m_defaultFuelPolicyMatcher != null)
            {
                try
                {
                    var policy = m_defaultFuelPolicyMatcher.GetFuelPolicyFor(FlightSpec);
                    if (policy != null)
                    {
                        FlightSpec.FuelPolicy = policy;
                    }
                    else
                    {
                        resetFuelPolicy();
                    }
                }
                catch (Exception e)
                {
                    m_log.Warning("Error while loading fuel policy", e);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Error while loading default fuel policy for flight", FlightSpec?.UniqueId);
                }
            }
        }
        /// <summary>
        /// 0 when no flight log has been calculated yet.
        /// </summary>
        public Double GainLoss
        {
            get
            {
                if (FlightLog == null)
                    return 0;
                return FlightLog.GainLoss;
            }
        }
        #region IObserver-based events

        /// <summary>
        /// Observer callback that accepts every event and does nothing; subclasses override it to
        /// react.
        /// </summary>
        public virtual bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            return true;
        }

        public void OnExceptionoccurred(ASException ex)
        {
            m_log.CriticalError("Exception raised by an observed subject", ex);
        }
        #endregion

        #region EventHandlers
        public event EventHandler FlightSpecificationChanged;
        public event EventHandler CustomEtopsCircleChanged;
        public event EventHandler ETPPointsChanged;
        public event EventHandler TemporaryEtopsCircleChanged;
        public event EventHandler RouteCompareEnded;
        public event EventHandler RouteChanged;
        public event EventHandler PDFPathChanged;
        #endregion
        #region other eventhandlers
        public event EventHandler AlternateAirportChanged;
        public event EventHandler AlternateRouteChanged;

        public event EventHandler OnShowDialogBoxEvent;

        public event EventHandler CalculationStarted;

        public event EventHandler CalculationEnded;

        public event EventHandler CalculationError;

        public event EventHandler SingleEngineOpsCalculationStarted;

        public event EventHandler SingleEngineOpsCalculationEnded;

        public event EventHandler GridMoraCalculationStarted;

        public event EventHandler GridMoraCalculationEnded;
        public event EventHandler PDPPointCalculationStarted;

        public event EventHandler PDPPointCalculationEnded;
        public event EventHandler OnShowPopupChangeFlightLevel;

        /// <summary>
        /// Forwards the caller's sender and arguments unchanged, so subscribers do not necessarily
        /// receive the controller as sender.
        /// </summary>
        public void RaiseShowPopupChangeFlightLevel(object sender, EventArgs eventArgs)
        {
            OnShowPopupChangeFlightLevel?.Invoke(sender, eventArgs);
        }

        public event ProgressEventHandler FlightCalculationProgressChanged;

        public event EventHandler OnSelectedGuideItemChanged;
        public void SelectedGuideItemChanged(object sender, EventArgs eventArgs)
        {
            OnSelectedGuideItemChanged?.Invoke(sender, eventArgs);
        }
        /// <summary>
        /// The stop flag is cleared and the waiting flag set before the event fires, so handlers
        /// already see IsAwaitingPDPPointCalculation as true.
        /// </summary>
        public void RaisePDPPointCalculationStarted()
        {
            FlightSpec.NeedPDPPlanningCalculationStopped = false;
            IsAwaitingPDPPointCalculation = true;

            ASLogManager.Instance.GetLogger(GetType()).Debug("PPS-4385 RaisePDPCalculationStarted");
            PDPPointCalculationStarted?.Invoke(this, System.EventArgs.Empty);
        }
        public bool IsAwaitingPDPPointCalculation { get; set; }
        public void RaisePDPPointCalculationEnded()
        {
            IsAwaitingPDPPointCalculation = false;
            ASLogManager.Instance.GetLogger(GetType()).Debug("PPS-4385 RaisePDPCalculationEnded");
            PDPPointCalculationEnded?.Invoke(this, System.EventArgs.Empty);
        }
        /// <summary>
        /// True while at least one blocking calculation is outstanding. Example: two starts and one
        /// end leave the count at 1, so the result is true. A negative count is logged as critical
        /// and treated as not waiting.
        /// </summary>
        public bool IsAwaitingFlightCalculation
        {
            get
            {
                if (_ongoingBlockingCalculations < 0)
                {
                    ASLogManager.Instance.GetLogger(GetType()).CriticalError(string.Format("PPS-4336 Calculation counter error! Count:{0}", _ongoingBlockingCalculations));
                }
                return _ongoingBlockingCalculations > 0;
            }
        }
        /// <summary>
        /// Cleared in RaiseCalculationError, so an aborted calculation does not leave it stuck as
        /// true.
        /// </summary>
        public bool IsAwaitingGridMoraCalculation { get; protected set; }
        /// <summary>
        /// The counter is increased whether or not anyone subscribes; SetNoERAALTWarning only runs
        /// when there is a subscriber.
        /// </summary>
        protected void RaiseCalculationStarted()
        {
            _ongoingBlockingCalculations++;

            EventHandler handler = CalculationStarted;
            if (handler != null)
            {
                SetNoERAALTWarning();
                handler(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Supports nested calculations. Example: start, start gives 2; the first end gives 1 and
        /// returns early without an event; the second end gives 0, sets the ERA alternate warning
        /// and raises CalculationEnded.
        /// </summary>
        protected void RaiseCalculationEnded()
        {
            _ongoingBlockingCalculations--;
            if (IsAwaitingFlightCalculation)
                return;
            EventHandler handler = CalculationEnded;
            if (handler != null)
            {
                SetERAALTWarning();
                handler(this, System.EventArgs.Empty);
            }
        }
        /// <summary>
        /// An error also closes one bracket. The counter is decreased, and CalculationError fires
        /// only when no other blocking calculation is still outstanding.
        /// </summary>
        protected void RaiseCalculationError(EventArgs e)
        {
            _ongoingBlockingCalculations--;
            ASLogManager.Instance.GetLogger(GetType()).Debug(string.Format("PPS-4350 RaiseCalculationError Count:{0}", _ongoingBlockingCalculations));
            if (IsAwaitingFlightCalculation)
                return;
            IsAwaitingGridMoraCalculation = false;        // If we are aborting (due to non-valid flights) then this won't get set otherwise.
            CalculationError?.Invoke(this, e);
        }

        //The following methods handles raising of e2e events
        private void RaisePDFPathChanged()
        {
            PDFPathChanged?.Invoke(this, System.EventArgs.Empty);
        }
        public event EventHandler LaunchAirportInformationAsChildWindow;
        /// <summary>
        /// The arguments are a LaunchAirportInformationAsChildWindowEventArgs passed through a
        /// plain EventHandler, so subscribers have to cast them to read the user, ICAO code and
        /// time.
        /// </summary>
        public void RaiseLaunchAirportInformationAsChildWindow(ASInterfaces.UserInterfaces.IUser user, String icao, DateTime time)
        {
            EventHandler handler = LaunchAirportInformationAsChildWindow;
            if (handler != null)
            {
                var args = new LaunchAirportInformationAsChildWindowEventArgs { User = user, ICAO = icao, Time = time };
                handler(this, args);
            }
        }

        private void RaiseAlternateAirportChanged()
        {
            AlternateAirportChanged?.Invoke(this, System.EventArgs.Empty);
        }
        private void RaiseAlternateRouteChanged()
        {
            AlternateRouteChanged?.Invoke(this, System.EventArgs.Empty);
        }
        #endregion
        #region Temporary Items
        public MapItemCollection TemporaryMapItems { get { return m_TemporaryMapItems; } }
        public event EventHandler TemporaryMapItemsCollectionChanged;
        public event EventHandler DraftRoutesCollectionChanged;

        /// <summary>
        /// A null item is ignored and raises no event. persistExistingItems is passed through to
        /// the collection.
        /// </summary>
        public void AddTemporaryItem(IMapEnabledItem item, bool persistExistingItems = false)
        {
            if (item == null)
                return;
            TemporaryMapItems.Add(item, persistExistingItems);
            RaiseTemporaryMapItemsCollectionChangedEvent();
        }

        /// <summary>
        /// The change event fires even when the collection was already empty.
        /// </summary>
        public void ClearTemporaryMapItems()
        {
            TemporaryMapItems.Clear();
            RaiseTemporaryMapItemsCollectionChangedEvent();
        }

        public void ClearDraftRoutes()
        {
            DraftRoutes.Clear();
            RaiseDraftRoutesCollectionChangedEvent();
        }
        #endregion
        #region VerticalOptimization
        /// <summary>
        /// The setter wraps the change in a property transaction and raises PropertyChanged before
        /// the commit. The event fires even when the value has not changed.
        /// </summary>
        public bool VerticalProfileOptimizationEnabled
        {
            get
            {
                return m_VerticalOptimizationEnabled;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(VerticalProfileOptimizationEnabled)))
                {
                    m_VerticalOptimizationEnabled = value;
                    if (PropertyChanged != null)
                        PropertyChanged(this, new PropertyChangedEventArgs(nameof(VerticalProfileOptimizationEnabled)));
                    transaction.Commit();
                }
            }
        }
        #endregion

        /// <summary>
        /// Detaches only the specification-changed handler. m_FlightSpec must be non-null when this
        /// is called.
        /// </summary>
        public void DeattachFlightSpecChanged()
        {
            m_FlightSpec.FlightSpecificationChanged -= m_FlightSpec_FlightSpecificationChanged;
        }
        /// <summary>
        /// Abort only applies when the calculator wrapper is not invalidated and holds a threaded
        /// calculator; any other calculator is left running.
        /// </summary>
        public void StopAllCalculations()
        {
            if (!m_FlightCalculator.IsInvalidated && m_FlightCalculator.Instance is EThreadedFlightCalculator)
            {
                (m_FlightCalculator.Instance as EThreadedFlightCalculator).AbortCalculations();
            }
        }

        /// <summary>
        /// Calculations are stopped first so nothing is running when the calculators are disposed.
        /// Both route calculators have the shared RouteCompareEnded handler removed before
        /// disposal. The aircraft repository is released and the aircraft list is cleared and
        /// dropped, then the controller unsubscribes and disposes the flight calculator last.
        /// </summary>
        public virtual void Dispose()
        {
            StopAllCalculations();
            if (m_RouteCompareCalculator != null)
            {
                m_RouteCompareCalculator.RouteCompareEnded -= m_RouteCompareCalculator_RouteCompareEnded;
                m_RouteCompareCalculator.Dispose();
            }
            if (m_AlternateRouteCalculator != null)
            {
                m_AlternateRouteCalculator.RouteCompareEnded -= m_RouteCompareCalculator_RouteCompareEnded;
                m_AlternateRouteCalculator.Dispose();
            }
            m_AircraftRepository.Instance = null; // Let Aircraft go back into the collection
            m_AircraftList.Instance.Clear();
            m_AircraftList = null;

            m_RouteCompareCalculator = null;
            m_AlternateRouteCalculator = null;
            Unsubscribe(this, null);
            if (FlightCalculator != null)
                FlightCalculator.Dispose();
        }

        /// <summary>
        /// Returns the current PropertyChanged delegate, which is null when nobody has subscribed.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return PropertyChanged;
        }

        public ITransactionController TransactionController
        {
            get
            {
                return m_Subject;
            }
            set
            {
                m_Subject = value;
            }
        }
        #region RaiseEvents
        public void RaiseTemporaryMapItemsCollectionChangedEvent()
        {
            TemporaryMapItemsCollectionChanged?.Invoke(this, System.EventArgs.Empty);
        }

        public void RaiseDraftRoutesCollectionChangedEvent()
        {
            DraftRoutesCollectionChanged?.Invoke(this, System.EventArgs.Empty);
        }
        /// <summary>
        /// The sender passed to subscribers is the property name string, not the controller;
        /// ETPPointsChanged and TemporaryEtopsCircleChanged follow the same rule.
        /// </summary>
        public void RaiseCustomETOPSChangedEvent(string property)
        {
            CustomEtopsCircleChanged?.Invoke(property, System.EventArgs.Empty);
        }
        public void RaiseETPPointsChangedEvent(string property)
        {
            ETPPointsChanged?.Invoke(property, System.EventArgs.Empty);
        }

        /// <summary>
        /// Packs the ETOPS airports, the on-map flags for the three circles and the custom circle,
        /// and the custom distance into one event argument object; the property name is passed as
        /// sender.
        /// </summary>
        public void RaiseTemporaryETOPSChangedEvent(
            string property,
            List<IAirport> etopsAirports,
            bool showOnMapETOPSCircle0,
            bool showOnMapETOPSCircle1,
            bool showOnMapETOPSCircle2,
            bool showOnMapETOPSCustom,
            ASLength etopsDistanceCustom)
        {
            TemporaryEtopsCircleChanged?.Invoke(property, new TemporaryEtopsCircleChangedEventArgs(
                etopsAirports,
                showOnMapETOPSCircle0,
                showOnMapETOPSCircle1,
                showOnMapETOPSCircle2,
                showOnMapETOPSCustom,
                etopsDistanceCustom));
        }

        private void RaiseRouteChangedEvent(EFlightRoute route, SpecificRouteType routeType)
        {
            RouteChanged?.Invoke(this, new RouteChangedEventArgs(route, routeType));
        }
        /// <summary>
        /// Observers registered through the subject are notified before the .NET event subscribers.
        /// </summary>
        public void RaiseFlightSpecChangedEvent()
        {
            NotifyObservers(m_FlightSpecificationChangedEvent, System.EventArgs.Empty);
            FlightSpecificationChanged?.Invoke(this, System.EventArgs.Empty);
        }

        protected void RaiseProgressEvent(int progress)
        {
            FlightCalculationProgressChanged?.Invoke(this, new ASProgressEventArgs(progress));
        }
        /// <summary>
        /// Must only be called after a log exists; with a null m_FlightLog it throws.
        /// HasInitialCalculationFinished is set first, then remarks, MEL data, OAT validity and
        /// follow-up calculations are updated, and observers and FlightLogChanged are told last, so
        /// listeners see the final state.
        /// </summary>
        public void RaiseFlightLogChangedEvent()
        {
            ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).Debug("RaiseFlightLogChangedEvent called");
            if (m_FlightLog == null)
            {
                ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).Debug("FlightLog is null");
                throw new Exception("Flight log changed event request, but flightlog is null?");
            }

            HasInitialCalculationFinished = true;

            if(FlightSpec.FlightRoute != null)
            {
                // First we need to call STAYINFO 
                ATCRemarksManager.AppendSTAYINFO(FlightSpec);
            }
            

            // All item 18 edits are grouped in one transaction under the MetaData group, so they
            // are committed as a single change.
            using (var transaction = ASPropertyAutoTransaction.BeginTransaction(
                this, EFlightDataChangedGroups.MetaData, "ATCItem18"))
            {
                // Important: We don't want any of the RIF for STAYINFO here. We want to calculate for the whole route.
                FlightSpec.ATCOtherInfoItem18 = GetCombinedATCRemarks(FlightSpec);

                // A log without EET/FIR text removes any stale EETFIR field left by an earlier
                // calculation. New text is appended only when the manager accepts it and the
                // specification asks for EET in the remarks.
                if (string.IsNullOrEmpty(m_FlightLog.EETFIR))
                    FlightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.EETFIR);
                if (ATCRemarksManager.AppendEETFIR(FlightSpec, m_FlightLog))
                {
                    if (FlightSpec.IncludeEETInATCRemarks)
                        FlightSpec.ATCOtherInfoItem18.Append(m_FlightLog.EETFIR, true, true);
                }
                // Always add out TOW (Takeoff weight) at the end of the field
                ATCRemarksManager.AppendTOW(FlightSpec, m_FlightLog);
                transaction.Commit();
            }

            // These steps run after the commit because they depend on the new log: the MEL refresh
            // and its warnings, the OAT route check that feeds SetLimitOATWarning, and the
            // single-engine and grid MORA calculations.
            UpdateMelSpecification();
            MinimumEquipmentListHandler.SendWarnings(FlightSpec);
            //OAT check-  verify flight level is met throughout flight route
            m_FlightRouteOATValid = OATValidateFlightRoute(FlightSpec);

            SetLimitOATWarning();
            CalculateSingleEngineOps();
            CalculateGridMora();
            // RIF remarks are appended only for reclearance flights or reduced contingency fuel,
            // after the item 18 rebuild, so they are not part of the whole-route calculation.
            if (FlightSpec.IsReclearenceFlight || FlightSpec.IsReducedContingencyFuel)
                ATCRemarksManager.AppendRIF(FlightSpec);

            // When the flightlog changes (or is calculated), update the mainlog information
            if (m_FlightLog.MainLogContent != null)
            {
                ProcessMainlogData(m_FlightLog.MainLogContent);
            }

            // Observers get a null argument here, while FlightLogChanged subscribers get
            // EventArgs.Empty.
            NotifyObservers(m_FlightLogChangedEvent, null);
            FlightLogChanged?.Invoke(this, EventArgs.Empty);
        }
        private void RaiseShowRouteOnMapChangedEvent()
        {
            ShowRouteOnMapChanged?.Invoke(this, System.EventArgs.Empty);
        }
        #endregion
    }
}
