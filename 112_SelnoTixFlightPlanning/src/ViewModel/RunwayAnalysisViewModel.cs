/*
 * Decides whether runway analysis can be offered for the current user and aircraft, and holds one
 * session view model for each airport role: departure, destination, two alternates and DAlt. The
 * constructor only stores the flight data controller. InitializeRunwayAnalysisViewModel then
 * resolves the user's managers and licensing on a background thread and, if every check passes,
 * calls InitializeSessionViewModels. That method builds the sessions through the subclass factory,
 * wires the dialog-result commands and the flight-log handler, and enables analysis. Enabling
 * starts prepairRunwayAnalysis on another thread, which checks aircraft registration, loads flap
 * settings asynchronously and toggles session visibility through the UI dispatcher. Session
 * completions are forwarded as RWACalculationCompleted on the UI thread, and computed mass limits
 * are written back into the flight specification.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.View.RunwayAnalysis;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using ASConfiguration;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Threading;
using System;
using System.Runtime.Remoting.Messaging;
using System.Windows;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Linq;
using System.Collections.Generic;
using System.Threading;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Subclasses supply the session factory and the two licensing checks. Everything else,
    /// including threading and visibility handling, lives here and is shared.
    /// </summary>
    public abstract class RunwayAnalysisViewModel : ASViewModelBase, IPreviewEnabledViewModel
    {
        /// <summary>
        /// Set while a preparation pass runs. It is read and written only while prepareLock is
        /// held, and the finally block in prepairRunwayAnalysis clears it on every exit path.
        /// </summary>
        private bool isPreparing = false;
        /// <summary>
        /// Never null after construction, and its User was non-null at that time. It supplies the
        /// user, aircraft, airports and flight specification that every other member reads.
        /// </summary>
        private CFlightDataController m_Parent;
        /// <summary>
        /// Resolved on the initialisation thread with an "as" cast, so it stays null until then, or
        /// if the resolved manager is not an IMRWAnalysisManager. prepairRunwayAnalysis uses it for
        /// the registration check.
        /// </summary>
        protected IMRWAnalysisManager m_RWAnalysisManager;
        /// <summary>
        /// Written directly in two places, which skips both the change notification and the
        /// enableRunwayAnalysis call that the RunwayAnalysisEnabled setter performs.
        /// </summary>
        private bool m_RunwayAnalysisEnabled;
        /// <summary>
        /// Visibility.Visible is the enum's zero value, so the checkbox reads as visible until some
        /// path sets Hidden or Collapsed.
        /// </summary>
        private Visibility m_RunwayAnalysisCheckBoxVisible;
        /// <summary>
        /// Holds the union of takeoff and landing flap configurations. It is assigned from the
        /// asynchronous callback in LoadFlapSettings and becomes null when loading fails.
        /// </summary>
        private IEAircraftFlapsConfiguration[] m_FlapSettings;
        /// <summary>
        /// Remembers the last tail number checked, so the "not available for aircraft" warning is
        /// sent only when the tail number differs from the previous check.
        /// </summary>
        private string m_PreviousTestedAircraftTailNumber;
        /// <summary>
        /// Filled by the initialisation thread. A null m_UserSettings at preparation time makes
        /// prepairRunwayAnalysis disable analysis entirely.
        /// </summary>
        private IUserSpecificManagersRepository m_UserSpecificManagersInstance;
        private IUserSettings m_UserSettings = null;
        protected Boolean? m_AccountIsLicensedByProvider = null;

        #region RWA Runway analysis commands and dialogresults

        /// <summary>
        /// InitializeSessionViewModels and initialiseRWAModule fill only the departure,
        /// destination, Alt1, Alt2 and DAlt pairs. The ERA and RCF pairs change only through their
        /// public setters.
        /// </summary>
        private RunwayAnalysisSessionViewModel m_DepAnalysis;
        private RelayCommand<Boolean?> m_DepDialogResult;
        private RunwayAnalysisSessionViewModel m_DaltAnalysis;
        private RelayCommand<Boolean?> m_DaltDialogResult;
        private RunwayAnalysisSessionViewModel m_DestAnalysis;
        private RelayCommand<Boolean?> m_DestDialogResult;
        private RunwayAnalysisSessionViewModel m_Alt1Analysis;
        private RelayCommand<Boolean?> m_Alt1DialogResult;
        private RunwayAnalysisSessionViewModel m_Alt2Analysis;
        private RelayCommand<Boolean?> m_Alt2DialogResult;
        private RunwayAnalysisSessionViewModel m_ERAAnalysis;
        private RelayCommand<Boolean?> m_ERADialogResult;
        private RunwayAnalysisSessionViewModel m_RCFAnalysis;
        private RelayCommand<Boolean?> m_RCFDialogResult;

        #endregion

        #region Preview
        /// <summary>
        /// Created lazily by the PreviewItem getter.
        /// </summary>
        private ASPreviewItem m_PreviewItem;
        #endregion

        protected static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(RunwayAnalysisViewModel));

        /// <summary>
        /// Called five times by InitializeSessionViewModels, once per airport role, with the
        /// matching flight phase and session type. This instance is passed in so each session can
        /// reach back to it.
        /// </summary>
        protected abstract RunwayAnalysisSessionViewModel CreateRunwayAnalysisSessionViewModel(RunwayAnalysisViewModel runwayAnalysisViewModel, RunwayAnalysisFlightPhase phase, RunwayAnalysisSessionType sessionType);

        /// <summary>
        /// Checked first on the initialisation thread. False hides the checkbox and stops
        /// initialisation before any session exists.
        /// </summary>
        protected abstract Boolean rwaModuleIsLicensed(CFlightDataController parent);

        /// <summary>
        /// Read only after the module licence check passes. False logs a warning, sends an info
        /// message keyed by the flight's unique id, and hides the checkbox.
        /// </summary>
        protected abstract Boolean accountIsLicensedByProvider { get; }

        public abstract void Update(IEFlightSpecification specification);

        /// <summary>
        /// Serialises preparation threads, so only one at a time runs the registration check, flap
        /// loading and visibility changes.
        /// </summary>
        private object prepareLock = new object();

        /// <summary>
        /// Rejects a null controller or a controller without a user. The disabling call only queues
        /// work on the UI dispatcher, so it takes effect after the exception has already been
        /// thrown.
        /// </summary>
        protected RunwayAnalysisViewModel(CFlightDataController parent)
        {
            if (parent == null || parent.User == null)
            {
                s_Log.CriticalError("Invalid flight data controller passed to Runway Analysis View Model.");
                disableRunwayAnalysis(Visibility.Visible);
                throw new ArgumentNullException("parent", "Null- or illegal flight data controller passed to runway analysis view model constructor.");
            }
            m_Parent = parent;
        }

        #region Calculated Limit Events

        /// <summary>
        /// Raised synchronously on the calling thread by the On... methods below. The RWA
        /// calculation events, by contrast, marshal to the UI dispatcher.
        /// </summary>
        public event EventHandler CalculatedTakeoffLimitChanged;
        public event EventHandler CalculatedLandingLimitChanged;

        protected virtual void OnCalculatedTakeoffLimitChanged(EventArgs e)
        {
            if (CalculatedTakeoffLimitChanged != null)
                CalculatedTakeoffLimitChanged(this, e);
        }

        protected virtual void OnCalculatedLandingLimitChanged(EventArgs e)
        {
            if (CalculatedLandingLimitChanged != null)
                CalculatedLandingLimitChanged(this, e);
        }

        #endregion

        /// <summary>
        /// Returns at once; all checks run on a new background thread. The sessions are cleared
        /// first, so bindings see none until InitializeSessionViewModels rebuilds them, or stays
        /// empty if a check fails.
        /// </summary>
        public virtual void InitializeRunwayAnalysisViewModel()
        {
            // Appears only in the provider-licence warning. "(empty)" is logged when the user has
            // no name object or the name is empty.
            string userName = "(empty)";
            if (m_Parent.User.UserName != null && !string.IsNullOrEmpty(m_Parent.User.UserName.UserName))
                userName = m_Parent.User.UserName.UserName;
            // Only the five rebuilt roles are cleared; the ERA and RCF sessions keep whatever they
            // held.
            DepAnalysis = null;
            DestAnalysis = null;
            Alt1Analysis = null;
            Alt2Analysis = null;
            DaltAnalysis = null;

            // IsBackground lets the process exit without waiting for this thread, and the Guid
            // suffix gives each thread a distinct name.
            new Thread(() =>
                {
                    // The indeterminate load indicator stays active until the using block ends,
                    // including on the early returns.
                    using (ASLoadHelper.StartIndeterminateLoad("Checking Runway Analysis availability"))
                    {
                        // A null repository leads to the else branch, which disables analysis but
                        // leaves the checkbox visible.
                        m_UserSpecificManagersInstance = EApplication.UserInstance(m_Parent.User);
                        if (m_UserSpecificManagersInstance != null)
                        {
                            m_UserSettings = m_UserSpecificManagersInstance.UserSettings;
                            m_RWAnalysisManager = m_UserSpecificManagersInstance.ResolveManager(typeof(IMRWAnalysisManager)) as IMRWAnalysisManager;
                            m_RunwayAnalysisEnabled = true; // Enabled641105 - will revert to 'false' later on, when an error occurs.

                            // module not licensed (should not even get buttons)
                            if (!rwaModuleIsLicensed(m_Parent))
                            {
                                // Hidden rather than Visible, so an unlicensed module shows no
                                // checkbox at all.
                                disableRunwayAnalysis(Visibility.Hidden);
                                return;
                            }

                            // No runway analysis for this account possible
                            if (!accountIsLicensedByProvider)
                            {
                                s_Log.WarningFormat("Runway Analysis is licensed for user '{0}' with SKYDESK, but not with the provider. Disabling RWA.", userName);
                                disableRunwayAnalysis(Visibility.Hidden);
                                string infoMessage = "Runway analysis is not available for this account";
                                // The null-conditional chain passes a null id when the controller
                                // has no flight specification, instead of throwing.
                                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, infoMessage, m_Parent?.FlightSpec?.UniqueId);
                                return;
                            }

                            // Runs on this background thread, so sessions are created and their
                            // property-change notifications are raised off the UI thread.
                            InitializeSessionViewModels();
                        }
                        else
                        {
                            s_Log.Info("Unable to retrieve the user instance of the user '" + m_Parent.User.ToString() + "'");
                            // Unlike the licensing failures, this leaves the checkbox visible but
                            // disabled.
                            disableRunwayAnalysis(Visibility.Visible);
                            // This runs on the background thread; the caller of
                            // InitializeRunwayAnalysisViewModel has already returned, so it is only logged.
                            s_Log.CriticalError("Unable to retrieve user instance for current user.");
                        }
                    }
                })
            { IsBackground = true, Name = "RunwayAnalysisViewModel.InitializeRunwayAnalysisViewModel" + Guid.NewGuid().ToString() }.Start();
        }

        /// <summary>
        /// Copying the handler to a local keeps a concurrent unsubscribe from nulling it between
        /// the check and the call. Invoke blocks the caller until the handlers finish on the UI
        /// thread.
        /// </summary>
        private void RaiseRWACalculationCompleted()
        {
            var handler = RWACalculationCompleted;
            if (handler != null)
                DispatcherHelper.UIDispatcher.Invoke(() => handler(this, EventArgs.Empty));
        }

        private void RaiseRWACalculationStarted()
        {
            var handler = RWACalculationStarted;
            if (handler != null)
                DispatcherHelper.UIDispatcher.Invoke(() => handler(this, EventArgs.Empty));
        }

        public event EventHandler RWACalculationCompleted;
        public event EventHandler RWACalculationStarted;

        /// <summary>
        /// Overrides that do not call the base method stop the event from being raised.
        /// </summary>
        protected virtual void OnRWACalculationStarted()
        {
            RaiseRWACalculationStarted();
        }
        protected virtual void OnRWACalculationCompleted()
        {
            RaiseRWACalculationCompleted();
        }

        /// <summary>
        /// The order matters. The data hook runs before the sessions are built. All five sessions
        /// must exist before enableRunwayAnalysis, because it dereferences them without null
        /// checks. Finally, the command wiring must succeed before analysis is enabled.
        /// </summary>
        public void InitializeSessionViewModels()
        {
            LoadRunwayAnalysisData();

            DepAnalysis = CreateRunwayAnalysisSessionViewModel(
                this,
                RunwayAnalysisFlightPhase.Takeoff,
                RunwayAnalysisSessionType.Departure);
            // Every session forwards its completion to the one shared RWACalculationCompleted
            // event, so listeners get one notification per finished session with no hint of which
            // one. Sessions replaced by a later call keep these handlers attached.
            DepAnalysis.RWACalculationCompleted += (object o, EventArgs e) => { OnRWACalculationCompleted(); };

            DestAnalysis = CreateRunwayAnalysisSessionViewModel(
                this,
                RunwayAnalysisFlightPhase.Landing,
                RunwayAnalysisSessionType.Destination);
            // Only the departure session keeps its default takeoff adjustments. Each landing-phase
            // session turns them off.
            DestAnalysis.EnableTakeOffAdjustments = false;
            DestAnalysis.RWACalculationCompleted += (object o, EventArgs e) => { OnRWACalculationCompleted(); };

            Alt1Analysis = CreateRunwayAnalysisSessionViewModel(
                this,
                RunwayAnalysisFlightPhase.Landing,
                RunwayAnalysisSessionType.Alt1);
            Alt1Analysis.EnableTakeOffAdjustments = false;
            Alt1Analysis.RWACalculationCompleted += (object o, EventArgs e) => { OnRWACalculationCompleted(); };

            Alt2Analysis = CreateRunwayAnalysisSessionViewModel(
                this,
                RunwayAnalysisFlightPhase.Landing,
                RunwayAnalysisSessionType.Alt2);
            Alt2Analysis.EnableTakeOffAdjustments = false;
            Alt2Analysis.RWACalculationCompleted += (object o, EventArgs e) => { OnRWACalculationCompleted(); };

            DaltAnalysis = CreateRunwayAnalysisSessionViewModel(
                this,
                RunwayAnalysisFlightPhase.Landing,
                RunwayAnalysisSessionType.DAlt);
            DaltAnalysis.UseMaxLandingWeight = true; //Daltanalysis uses max landing weight, always
            DaltAnalysis.EnableTakeOffAdjustments = false;
            DaltAnalysis.RWACalculationCompleted += (object o, EventArgs e) => { OnRWACalculationCompleted(); };

            // Because this assignment skips the property, it neither notifies nor triggers
            // enableRunwayAnalysis.
            m_RunwayAnalysisEnabled = true; // Enabled641105 - will revert to 'false' later on, when an error occurs.
            

            // initialiseRWAModule returns false only when it catches an exception.
            if (!initialiseRWAModule(m_Parent))
            {
                disableRunwayAnalysis(Visibility.Hidden);
                return;
            }
            
            // Reads the field set just above, so it is false only if something else, such as a
            // dispatched disableRunwayAnalysis, cleared it in between.
            if (!RunwayAnalysisEnabled)
            {
                disableRunwayAnalysis(Visibility.Visible);
                return;
            }
            // Called directly because the RunwayAnalysisEnabled setter would return early: the
            // value is already true and unchanged.
            enableRunwayAnalysis(true);
        }

        /// <summary>
        /// Empty by default. Subclasses can load data here before any session is created.
        /// </summary>
        protected virtual void LoadRunwayAnalysisData()
        {
        }

        /// <summary>
        /// Only queues work with BeginInvoke and returns at once, so background threads can call
        /// it. Setting the property to false also runs enableRunwayAnalysis(false), but only if the
        /// value actually changed. setControlsEnabled then queues a second action that collapses
        /// the sessions.
        /// </summary>
        protected void disableRunwayAnalysis(Visibility checkBoxVisibility = Visibility.Hidden)
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
                {
                    RunwayAnalysisEnabled = false;
                    RunwayAnalysisCheckBoxVisible = checkBoxVisibility;
                    setControlsEnabled(false);
                }));
        }

        /// <summary>
        /// Returns true once the handler and all five commands are in place. Any exception is
        /// logged and turns into false.
        /// </summary>
        protected Boolean initialiseRWAModule(CFlightDataController parent)
        {
            try
            {
                // Any earlier subscription is removed first, so repeated initialisation keeps a
                // single handler.
                parent.FlightLogChanged -= new EventHandler(flightLogChanged);
                // Unsubscribing first keeps repeated initialisation to a single handler. This
                // works because delegates built from the same target and method compare equal.
                parent.FlightLogChanged += new EventHandler(flightLogChanged);
                // Each command reads its session property when it executes, not when it is built,
                // so it acts on whichever session is current. Analyses are requested only for a
                // true result with at least one selection, and a null selection list counts as
                // none. The preview signal is refreshed for every result, including false and
                // null.
                DepDialogResult = new RelayCommand<Boolean?>(dr =>
                {
                    if (dr == true && DepAnalysis.RunwayAnalysisSelections?.Any() == true)
                    {
                        DepAnalysis.RequestRunwayAnalyses(Aircraft);
                    }
                    SetShowAnalysisTab();
                });
                DestDialogResult = new RelayCommand<Boolean?>(dr =>
                {
                    if (dr == true && DestAnalysis.RunwayAnalysisSelections?.Any() == true)
                    {
                        DestAnalysis.RequestRunwayAnalyses(Aircraft);
                    }
                    SetShowAnalysisTab();
                });
                Alt1DialogResult = new RelayCommand<Boolean?>(dr =>
                {
                    if (dr == true && Alt1Analysis.RunwayAnalysisSelections?.Any() == true)
                    {
                        Alt1Analysis.RequestRunwayAnalyses(Aircraft);
                    }
                    SetShowAnalysisTab();
                });
                DaltDialogResult = new RelayCommand<Boolean?>(dr =>
                {
                    if (dr == true && DaltAnalysis.RunwayAnalysisSelections?.Any() == true)
                    {
                        DaltAnalysis.RequestRunwayAnalyses(Aircraft);
                    }
                    SetShowAnalysisTab();
                });
                Alt2DialogResult = new RelayCommand<Boolean?>(dr =>
                {
                    if (dr == true && Alt2Analysis.RunwayAnalysisSelections?.Any() == true)
                    {
                        Alt2Analysis.RequestRunwayAnalyses(Aircraft);
                    }
                    SetShowAnalysisTab();
                });
                return true;
            }
            catch (Exception e)
            {
                s_Log.CriticalError("Unkown error while initialising RWA module.", e);
            }
            return false;
        }

        /// <summary>
        /// Hidden and Collapsed both read as false, and setting false writes Collapsed. For
        /// example, if the checkbox is Hidden, setting false finds the value unchanged and leaves
        /// Hidden in place. Only RunwayAnalysisCheckBoxVisible raises a notification.
        /// </summary>
        public Boolean RunwayAnalysisCheckBoxIsVisible
        {
            get
            {
                return RunwayAnalysisCheckBoxVisible == Visibility.Visible;
            }
            set
            {
                if (RunwayAnalysisCheckBoxIsVisible != value)
                {
                    if (value)
                        RunwayAnalysisCheckBoxVisible = Visibility.Visible;
                    else
                        RunwayAnalysisCheckBoxVisible = Visibility.Collapsed;
                }
            }
        }

        public Visibility RunwayAnalysisCheckBoxVisible
        {
            get { return m_RunwayAnalysisCheckBoxVisible; }
            set
            {
                if (m_RunwayAnalysisCheckBoxVisible == value)
                    return;
                m_RunwayAnalysisCheckBoxVisible = value;
                RaisePropertyChanged("RunwayAnalysisCheckBoxVisible");
            }
        }

        /// <summary>
        /// A change to true runs enableRunwayAnalysis(true), which dereferences all five sessions.
        /// Setting true before InitializeSessionViewModels has built them therefore throws.
        /// </summary>
        public Boolean RunwayAnalysisEnabled
        {
            get
            {
                return m_RunwayAnalysisEnabled;
            }
            set
            {
                if (m_RunwayAnalysisEnabled == value)
                    return;
                m_RunwayAnalysisEnabled = value;
                RaisePropertyChanged("RunwayAnalysisEnabled");
                enableRunwayAnalysis(m_RunwayAnalysisEnabled);
            }
        }

        /// <summary>
        /// Read from the controller on every access and never cached, so it always reflects the
        /// controller's current aircraft.
        /// </summary>
        public IEAircraft Aircraft
        {
            get
            {
                return FlightDataController.Aircraft;
            }
        }
        /// <summary>
        /// Compares by reference. Each new array raises a notification and refreshes every
        /// session's items. When set from the LoadFlapSettings callback, this all runs on a
        /// thread-pool thread.
        /// </summary>
        public IEAircraftFlapsConfiguration[] FlapSettings
        {
            get
            {
                return m_FlapSettings;
            }
            set
            {
                if (m_FlapSettings == value)
                    return;
                m_FlapSettings = value;
                RaisePropertyChanged("FlapSettings");

                refreshItems();
            }
        }

        /// <summary>
        /// The null checks let this run before the sessions exist. ERA and RCF are not refreshed.
        /// </summary>
        protected void refreshItems()
        {
            if (DepAnalysis != null)
                DepAnalysis.RefreshItems();
            if (DestAnalysis != null)
                DestAnalysis.RefreshItems();
            if (Alt1Analysis != null)
                Alt1Analysis.RefreshItems();
            if (Alt2Analysis != null)
                Alt2Analysis.RefreshItems();
            if (DaltAnalysis != null)
                DaltAnalysis.RefreshItems();
        }



        /// <summary>
        /// This and the session and command properties below compare by reference and notify only
        /// when a different instance is assigned.
        /// </summary>
        public RunwayAnalysisSessionViewModel DepAnalysis
        {
            get { return m_DepAnalysis; }
            set
            {
                if (m_DepAnalysis == value)
                    return;
                m_DepAnalysis = value;
                RaisePropertyChanged("DepAnalysis");
            }
        }

        public RunwayAnalysisSessionViewModel DaltAnalysis
        {
            get { return m_DaltAnalysis; }
            set
            {
                if (m_DaltAnalysis == value)
                    return;
                m_DaltAnalysis = value;
                RaisePropertyChanged("DaltAnalysis");
            }
        }

        public RunwayAnalysisSessionViewModel DestAnalysis
        {
            get { return m_DestAnalysis; }
            set
            {
                if (m_DestAnalysis == value)
                    return;
                m_DestAnalysis = value;
                RaisePropertyChanged("DestAnalysis");
            }
        }

        public RunwayAnalysisSessionViewModel Alt1Analysis
        {
            get { return m_Alt1Analysis; }
            set
            {
                if (m_Alt1Analysis == value)
                    return;
                m_Alt1Analysis = value;
                RaisePropertyChanged("Alt1Analysis");
            }
        }

        public RunwayAnalysisSessionViewModel Alt2Analysis
        {
            get { return m_Alt2Analysis; }
            set
            {
                if (m_Alt2Analysis == value)
                    return;
                m_Alt2Analysis = value;
                RaisePropertyChanged("Alt2Analysis");
            }
        }

        public RunwayAnalysisSessionViewModel ERAAnalysis
        {
            get { return m_ERAAnalysis; }
            set
            {
                if (m_ERAAnalysis == value)
                    return;
                m_ERAAnalysis = value;
                RaisePropertyChanged("ERAAnalysis");
            }
        }

        public RunwayAnalysisSessionViewModel RCFAnalysis
        {
            get { return m_RCFAnalysis; }
            set
            {
                if (m_RCFAnalysis == value)
                    return;
                m_RCFAnalysis = value;
                RaisePropertyChanged("RCFAnalysis");
            }
        }

        public RelayCommand<Boolean?> DepDialogResult
        {
            get { return m_DepDialogResult; }
            set
            {
                if (m_DepDialogResult == value)
                    return;
                m_DepDialogResult = value;
                RaisePropertyChanged("DepDialogResult");
            }
        }

        public RelayCommand<Boolean?> DaltDialogResult
        {
            get { return m_DaltDialogResult; }
            set
            {
                if (m_DaltDialogResult == value)
                    return;
                m_DaltDialogResult = value;
                RaisePropertyChanged("DaltDialogResult");
            }
        }

        public RelayCommand<Boolean?> DestDialogResult
        {
            get { return m_DestDialogResult; }
            set
            {
                if (m_DestDialogResult == value)
                    return;
                m_DestDialogResult = value;
                RaisePropertyChanged("DestDialogResult");
            }
        }

        public RelayCommand<Boolean?> Alt1DialogResult
        {
            get { return m_Alt1DialogResult; }
            set
            {
                if (m_Alt1DialogResult == value)
                    return;
                m_Alt1DialogResult = value;
                RaisePropertyChanged("Alt1DialogResult");
            }
        }

        public RelayCommand<Boolean?> Alt2DialogResult
        {
            get { return m_Alt2DialogResult; }
            set
            {
                if (m_Alt2DialogResult == value)
                    return;
                m_Alt2DialogResult = value;
                RaisePropertyChanged("Alt2DialogResult");
            }
        }

        public RelayCommand<Boolean?> ERADialogResult
        {
            get { return m_ERADialogResult; }
            set
            {
                if (m_ERADialogResult == value)
                    return;
                m_ERADialogResult = value;
                RaisePropertyChanged("ERADialogResult");
            }
        }

        public RelayCommand<Boolean?> RCFDialogResult
        {
            get { return m_RCFDialogResult; }
            set
            {
                if (m_RCFDialogResult == value)
                    return;
                m_RCFDialogResult = value;
                RaisePropertyChanged("RCFDialogResult");
            }
        }

        // IPreviewEnabledViewModel members
        public ASPreviewItem PreviewItem
        {
            // Created on first access, with CreateView as its element generator. If the setter
            // assigns null, the next get creates a fresh item.
            get
            {
                if (m_PreviewItem == null)
                {
                    m_PreviewItem = new ASPreviewItem { Header = "Runway Analysis", GenerateUIElement = CreateView };
                }

                return m_PreviewItem;
            }
            set
            {
                m_PreviewItem = value;
            }
        }

        // Properties used by the preview view model
        public IUserSpecificManagersRepository UserSpecificManagersInstance
        {
            // Stays null until the initialisation thread has resolved the user's repository.
            get
            {
                return m_UserSpecificManagersInstance;
            }
        }

        public ASInterfaces.UserInterfaces.IAccount CurrentAccount
        {
            get
            {
                // Reads through the controller's user on every access.
                return FlightDataController.User.CurrentAccount;
            }
        }

        /// <summary>
        /// Refreshes the status of the five sessions. Each refresh catches its own exception, so
        /// one failing session does not stop the rest.
        /// </summary>
        private void flightLogChanged(object sender, EventArgs e)
        {
            try
            {
                refreshController(DepAnalysis);
                refreshController(DaltAnalysis);
                refreshController(DestAnalysis);
                refreshController(Alt1Analysis);
                refreshController(Alt2Analysis);
            }
            catch (Exception expt)
            {
                s_Log.CriticalError("An exception occurred while handling FlightLogChanged event.", expt);
            }
        }

        private static void refreshController(RunwayAnalysisSessionViewModel controller)
        {
            try
            {
                if (controller != null)
                    controller.RefreshStatus();
            }
            catch (System.Exception expt)
            {
                s_Log.CriticalError("An exception occurred while refreshing status for RWA controller RWAnalysisReport.", expt);
            }
        }

        /// <summary>
        /// A single visible tab is enough to signal new data. For example, if only Alt1's tab is
        /// Visible, new data is signalled. When all sessions are null or no tab is visible, the
        /// preview is told that no data is available.
        /// </summary>
        internal void SetShowAnalysisTab()
        {
            if ((DepAnalysis != null && DepAnalysis.TabVisibility == Visibility.Visible) ||
                (DestAnalysis != null && DestAnalysis.TabVisibility == Visibility.Visible) ||
                (Alt1Analysis != null && Alt1Analysis.TabVisibility == Visibility.Visible) ||
                (Alt2Analysis != null && Alt2Analysis.TabVisibility == Visibility.Visible) ||
                (DaltAnalysis != null && DaltAnalysis.TabVisibility == Visibility.Visible))
                PreviewItem.SignalNewDataAvailable();
            else
                PreviewItem.SignalDataNotAvailable();
        }

        /// <summary>
        /// Uses the delegate BeginInvoke pattern, which the System.Runtime.Remoting.Messaging
        /// AsyncResult ties to .NET Framework, and returns before loading finishes. Any failure,
        /// including a null user repository, is logged and results in null. Union keeps a
        /// configuration found in both lists only once.
        /// </summary>
        internal virtual void LoadFlapSettings(IEAircraft aircraft)
        {
            new Func<IEAircraftFlapsConfiguration[]>(() =>
            {
                try
                {
                    var confTakeoff = EAircraftFlapsExtension.TakeoffFlapsConfigurations(aircraft, m_UserSpecificManagersInstance.User);
                    var confLanding = EAircraftFlapsExtension.LandingFlapsConfigurations(aircraft, m_UserSpecificManagersInstance.User);

                    return confTakeoff.Union(confLanding).ToArray();
                }
                catch (System.Exception ex_)
                {
                    s_Log.CriticalError("An exception occurred while loading aircraft flaps data.", ex_);
                    return null;
                }
            }).BeginInvoke(ar =>
            {
                // The callback gets the delegate back from AsyncResult.AsyncDelegate and calls
                // EndInvoke on it, which is how the loaded array is obtained. If either cast
                // fails, FlapSettings is left untouched.
                var result = ar as AsyncResult;
                if (result == null) return;
                var callback = result.AsyncDelegate as Func<IEAircraftFlapsConfiguration[]>;
                if (callback == null) return;
                FlapSettings = callback.EndInvoke(ar);
            }, null);
        }

        /// <summary>
        /// Builds a new view on every call, bound to this instance.
        /// </summary>
        internal RunwayAnalysisPreviewView CreateView()
        {
            return new RunwayAnalysisPreviewView { DataContext = this };
        }

        internal CFlightDataController FlightDataController
        {
            get
            {
                return m_Parent;
            }
        }

        /// <summary>
        /// Set only after a successful preparation of a registered aircraft.
        /// </summary>
        protected IEAircraft LastPreparedAircraft { get; set; }

        /// <summary>
        /// When enabling, the airports are assigned right away while preparation is still running
        /// on its own thread, so they are set before registration and flaps are known. When
        /// disabling, only the preview's data flag is cleared.
        /// </summary>
        private void enableRunwayAnalysis(Boolean enable)
        {
            if (enable)
            {
                prepairRunwayAnalysis(Aircraft);

                // applies the correct airports
                DepAnalysis.Airport = m_Parent.DepartureAirport;
                DestAnalysis.Airport = m_Parent.DestinationAirport;
                DaltAnalysis.Airport = m_Parent.DALT;
                Alt1Analysis.Airport = m_Parent.ALT1;
                Alt2Analysis.Airport = m_Parent.ALT2;
            }
            else
                PreviewItem.IsDataAvailable = false;
        }

        /// <summary>
        /// The visibility level is computed on the calling thread and applied on the UI thread.
        /// Disabling uses Collapsed, not Hidden.
        /// </summary>
        public void setControlsEnabled(Boolean enable)
        {
            Visibility vLevel = (enable) ? Visibility.Visible : Visibility.Collapsed;
            DispatcherHelper.UIDispatcher.BeginInvoke(new System.Action(() =>
            {
                if (DepAnalysis != null)
                {
                    DepAnalysis.Visible = vLevel;
                    // If this flight is part of a group a reclearence will try to copy values from the main flight, which causes errors in this vm
                    if (m_Parent != null && m_Parent.FlightSpec != null &&
                        m_Parent.FlightSpec.IsReclearenceFlight)
                    {
                        // A reclearance flight always collapses the departure session, whatever
                        // enable was passed.
                        DepAnalysis.Visible = Visibility.Collapsed;
                    }
                }
                if (DaltAnalysis != null) DaltAnalysis.Visible = vLevel;
                if (DestAnalysis != null) DestAnalysis.Visible = vLevel;
                if (Alt1Analysis != null) Alt1Analysis.Visible = vLevel;
                if (Alt2Analysis != null) Alt2Analysis.Visible = vLevel;
            }));
        }

        /// <summary>
        /// Starts a new thread on every call. The lock queues concurrent calls, so passes run one
        /// after another. Every return inside the try still reaches the finally block that clears
        /// isPreparing.
        /// </summary>
        public void prepairRunwayAnalysis(IEAircraft aircraft)
        {
            new Thread(() =>
            {
                lock (prepareLock)
                {
                    try
                    {
                        if (!isPreparing)
                        {
                            isPreparing = true;
                            // Here the disabling runs directly on this thread instead of going
                            // through disableRunwayAnalysis and the dispatcher.
                            if (m_UserSettings == null)
                            {
                                RunwayAnalysisEnabled = false;
                                RunwayAnalysisCheckBoxVisible = Visibility.Hidden;
                                setControlsEnabled(false);
                                return;
                            }

                            // An unregistered aircraft disables the controls and ends the
                            // preparation.
                            if ((aircraft == null) || (!m_RWAnalysisManager.IsRegistered(aircraft)))
                            {
                                // The short-circuit means IsRegistered is called only for a
                                // non-null aircraft, and it needs m_RWAnalysisManager to be
                                // resolved by then.
                                setControlsEnabled(false);
                                // Example: unregistered aircraft A warns once, and preparing A
                                // again stays silent. Switching to unregistered B warns, and going
                                // back to A warns again, because the stored tail number is now
                                // B's.
                                if ((aircraft != null) && (aircraft.TailNumber != m_PreviousTestedAircraftTailNumber))
                                {
                                    m_PreviousTestedAircraftTailNumber = aircraft.TailNumber;
                                    // m_UserSettings was found non-null above.
                                    if (m_UserSettings.ShouldInformRWANotAvailForAircraft)
                                    {
                                        string infoMessage = "Runway analysis is not available for aircraft";
                                        // The text uses the controller's current Aircraft, which
                                        // is not necessarily the aircraft argument being tested.
                                        if (Aircraft != null)
                                            infoMessage = infoMessage + ": " + Aircraft.TailNumber;
                                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                            infoMessage, m_Parent?.FlightSpec?.UniqueId);
                                    }
                                }
                                return;
                            }

                            if (aircraft != null)
                            {
                                m_PreviousTestedAircraftTailNumber = aircraft.TailNumber;
                                // Returns before the flaps are loaded, so FlapSettings arrives
                                // later, from the callback.
                                LoadFlapSettings(aircraft);
                                setControlsEnabled(true);
                                LastPreparedAircraft = aircraft;
                            }
                        }
                    }
                    catch (Exception e1)
                    {
                        // Any failure during preparation collapses all session controls.
                        s_Log.CriticalError("Unkown error while trying to enable RWA", e1);
                        setControlsEnabled(false);
                    }
                    finally
                    {
                        isPreparing = false;
                    }
                }
            })
            { Name = "RunwayAnalysisViewModel.prepairRunwayAnalysis" + Guid.NewGuid().ToString(), IsBackground = true }.Start();
        }

        #region RWA upload to CB

        /// <summary>
        /// Matched against an airport by Identifier in IsInWasCalculatedBeforeCBUploadList.
        /// </summary>
        public IList<IAirport> WasCalculatedBeforeCBUploadICAOList { get; set; }

        /// <summary>
        /// Reads false without a controller, and the setter does nothing without one.
        /// </summary>
        public Boolean RWAUploadToCBAllowed
        {
            get
            {
                return m_Parent != null && m_Parent.RWAUploadToCBAllowed;
            }
            set 
            {
                if (m_Parent == null)
                    return;
                m_Parent.RWAUploadToCBAllowed = value;
            }
        }

        /// <summary>
        /// A linear scan comparing Identifier values. A null lookup airport or a null list gives
        /// false with a debug log. Entries are expected to be non-null, because a null entry would
        /// throw.
        /// </summary>
        internal Boolean IsInWasCalculatedBeforeCBUploadList(IAirport lookup_airport)
        {
            if (lookup_airport == null)
            {
                s_Log.DebugFormat("lookup_airport is null");
                return false;
            }

            if (WasCalculatedBeforeCBUploadICAOList != null)
            {
                foreach (IAirport icao in WasCalculatedBeforeCBUploadICAOList)
                {
                    if (icao.Identifier == lookup_airport.Identifier)
                        return true;
                }
            }
            else
            {
                s_Log.DebugFormat("WasCalculatedBeforeCBUploadICAOList is null");
            }
            return false;
        }

        #endregion

        /// <summary>
        /// Requires the controller's FlightSpec to be non-null. Neither this method nor its landing
        /// counterpart raises the Calculated...LimitChanged events.
        /// </summary>
        internal void UpdateTakeOffMassLimit(ASMass CalculatedTakeoffLimit)
        {
            FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis = CalculatedTakeoffLimit;
        }

        internal void UpdateLandingMassLimit(ASMass CalculatedLandingLimit)
        {
            FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis = CalculatedLandingLimit;
        }

        #region ISinglePointView

        private bool _singlePointWindowVisible;

        public bool SinglePointWindowVisible
        {
            get
            {
                return _singlePointWindowVisible;
            }
            set
            {
                // MvvmLight's Set raises the notification only when the value actually changes.
                Set(() => SinglePointWindowVisible, ref _singlePointWindowVisible, value);
            }
        }

        private RelayCommand m_SinglePointWindowCloseCommand;
        /// <summary>
        /// Created on first access and reused after that.
        /// </summary>
        public RelayCommand SinglePointWindowCloseCommand
        {
            get
            {
                if(m_SinglePointWindowCloseCommand == null)
                {
                    m_SinglePointWindowCloseCommand = new RelayCommand(CloseSinglePointWindow, CloseSinglePointWindow_CanExecute);
                }

                return m_SinglePointWindowCloseCommand;
            }
        }

        /// <summary>
        /// Only the departure and destination sessions can block closing; a null session never
        /// blocks it. Example: with Dep null and Dest not clickable, the command cannot execute.
        /// </summary>
        private bool CloseSinglePointWindow_CanExecute()
        {
            if (DepAnalysis != null && !DepAnalysis.CloseIsClickable)
                return false;
            if (DestAnalysis != null && !DestAnalysis.CloseIsClickable)
                return false;
            return true;
        }

        /// <summary>
        /// Every existing session of the five roles gets OnClose before the window is hidden.
        /// </summary>
        private void CloseSinglePointWindow()
        {
            if(DepAnalysis != null)
                DepAnalysis.OnClose();
            if(DestAnalysis != null)
                DestAnalysis.OnClose();
            if(Alt1Analysis != null)
                Alt1Analysis.OnClose();
            if(Alt2Analysis != null)
                Alt2Analysis.OnClose();
            if(DaltAnalysis != null)
                DaltAnalysis.OnClose();

            SinglePointWindowVisible = false;
        }

        private RelayCommand m_SinglePointWindowCancelCommand;
        public RelayCommand SinglePointWindowCancelCommand
        {
            get
            {
                if(m_SinglePointWindowCancelCommand == null)
                {
                    m_SinglePointWindowCancelCommand = new RelayCommand(CancelSinglePointWindow, CancelSinglePointWindow_CanExecute);
                }

                return m_SinglePointWindowCancelCommand;
            }
        }

        /// <summary>
        /// The same rule as closing, based on the CancelIsClickable flags of the departure and
        /// destination sessions.
        /// </summary>
        private bool CancelSinglePointWindow_CanExecute()
        {
            // check if any of the analyses can be cancelled
            if (DepAnalysis != null && !DepAnalysis.CancelIsClickable)
                return false;
            if (DestAnalysis != null && !DestAnalysis.CancelIsClickable)
                return false;
            return true;
        }

        /// <summary>
        /// Unlike closing, cancelling only hides the window and calls no session's OnClose.
        /// </summary>
        private void CancelSinglePointWindow()
        {
            // close the window
            SinglePointWindowVisible = false;
        }

        #endregion ISinglePointView

    }
}
