/*
 * Drives the flight view's ribbon, flight-rule selection, child windows and command surface.
 * Picking a guide item collapses the other contextual ribbon groups before showing its own. Flight
 * rules are worked out from aircraft and airport data and pushed to the flight data controller.
 * Two child-window hosts, a module wrapper view and a layout popup, keep an open flag in step with
 * their content. Layout commands all delegate to the handler stored by Insert, and each popup
 * unhooks its Closing handler and clears the popup control when it closes.
 */
using SelnoTix.Controller.FlightDataController.EventArgClasses;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.Layout;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.FlightPlanning.Layout.Delegates;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.APG;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using ASConfiguration;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using Infrastructure;
using Infrastructure.Utility;
using Microsoft.Win32;
using MvvmFoundation.ModuleIntegration;
using Telerik.Windows.Controls;
using System;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.GarneRix;
using ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using Telerik.Windows.Controls.GridView;
using Unity;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        #region SelectedGuideItemChanged/ChangeTab Handler

        /// <summary>
        /// For each of the three contextual ribbon groups except the one for exceptedType, moves
        /// the selection to the main group's first page if that group's first page was selected,
        /// then collapses the group. Moving the selection first keeps a collapsed group from
        /// holding the active tab. Only the border intersection group is null-checked here.
        /// </summary>
        private void DeSelectExcept(GuideItemTypes exceptedType)
        {
            if (exceptedType != GuideItemTypes.BoarderIntersection && m_BorderIntersectionRibbonGroup != null)
            {
                if (m_BorderIntersectionRibbonGroup.Pages.First().IsSelected)
                {
                    m_BorderIntersectionRibbonGroup.Pages.First().IsSelected = false;
                    m_mainGroup.Pages.First().IsSelected = true;
                }
                m_BorderIntersectionRibbonGroup.Visibility = Visibility.Collapsed;
            }

            if (exceptedType != GuideItemTypes.Route)
            {
                if (m_RouteRibbonGroup.Pages.First().IsSelected)
                {
                    m_RouteRibbonGroup.Pages.First().IsSelected = false;
                    m_mainGroup.Pages.First().IsSelected = true;
                }
                m_RouteRibbonGroup.Visibility = Visibility.Collapsed;
            }

            if (exceptedType != GuideItemTypes.Dispatch)
            {
                if (m_DispatchRibbonGroup.Pages.First().IsSelected)
                {
                    m_DispatchRibbonGroup.Pages.First().IsSelected = false;
                    m_mainGroup.Pages.First().IsSelected = true;
                }
                m_DispatchRibbonGroup.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Example: for Route, the border intersection and dispatch groups are collapsed and the
        /// route group is shown with its first page selected. For a type with no case below, all
        /// three groups are collapsed and any selection they held falls back to the main group.
        /// </summary>
        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            DeSelectExcept(selectedGuideType);

            // Border intersection and dispatch groups are shown only when they exist.
            switch (selectedGuideType)
            {
                case GuideItemTypes.Route:
                    m_RouteRibbonGroup.Visibility = Visibility.Visible;
                    m_RouteRibbonGroup.Pages.First().IsSelected = true;
                    break;

                case GuideItemTypes.BoarderIntersection:
                    if (m_BorderIntersectionRibbonGroup != null)
                    {
                        m_BorderIntersectionRibbonGroup.Visibility = Visibility.Visible;
                        m_BorderIntersectionRibbonGroup.Pages.First().IsSelected = true;
                    }
                    break;

                case GuideItemTypes.Dispatch:
                    if (m_DispatchRibbonGroup != null)
                    {
                        m_DispatchRibbonGroup.Visibility = Visibility.Visible;
                        m_DispatchRibbonGroup.Pages.First().IsSelected = true;
                    }
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Derives the rule type in two stages. An aircraft whose ATC rules string is "V" in any
        /// case forces VFR. Otherwise the rules follow the IFR flags of both airports, and the
        /// method returns without change if either airport is missing.
        /// </summary>
        public void UpdateSelectedFlightRules()
        {
            Domain.Aircraft.EAircraft aircraft = FlightDataController.Aircraft;

            // ToUpper makes a stored "v" match as well as "V".
            if (aircraft != null && !string.IsNullOrEmpty(aircraft.ATCInfo.Rules) && aircraft.ATCInfo.Rules.ToUpper().Equals("V"))
            {
                // The setter is skipped when the value is already VFR, so the controller is not
                // told again and no change is raised.
                if (!SelectedFlightRules.Equals(FlightRulesType.Vfr))
                {
                    SelectedFlightRules = FlightRulesType.Vfr;
                }
            }
            else
            {
                if (FlightDataController?.DepartureAirport == null || FlightDataController?.DestinationAirport == null)
                    return;

                // Example: departure IFR false and destination IFR true gives VfrThenIfr, and both
                // false also gives VfrThenIfr. The IFR flag of the departure airport alone decides
                // whether the flight starts under VFR.
                if (FlightDataController.DepartureAirport.IFR == false && FlightDataController.DestinationAirport.IFR == false)
                {
                    SelectedFlightRules = FlightRulesType.VfrThenIfr;
                }
                else if (FlightDataController.DepartureAirport.IFR == false && FlightDataController.DestinationAirport.IFR == true)
                {
                    SelectedFlightRules = FlightRulesType.VfrThenIfr;
                }
                else if (FlightDataController.DepartureAirport.IFR == true && FlightDataController.DestinationAirport.IFR == false)
                {
                    SelectedFlightRules = FlightRulesType.IfrThenVfr;
                }
                else if (FlightDataController.DepartureAirport.IFR == true && FlightDataController.DestinationAirport.IFR == true)
                {
                    SelectedFlightRules = FlightRulesType.Ifr;
                }
            }
        }

        /// <summary>
        /// Maps a flight-rules entity to the enum by its runtime type. It writes the field
        /// directly, so the setter's warning and the push to the controller do not happen. An
        /// unmatched or null argument leaves the field as it was, but the change notification is
        /// still raised.
        /// </summary>
        public void UpdateSelectedFlightRules(IEFlightRules flightRules)
        {
            if (flightRules is EInstrumentalFlightRules)
            {
                m_FlightRuleType = FlightRulesType.Ifr;
            }
            else if (flightRules is EVisualFlightRules)
            {
                m_FlightRuleType = FlightRulesType.Vfr;
            }
            else if (flightRules is IFRThenVFRFlightRule)
            {
                m_FlightRuleType = FlightRulesType.IfrThenVfr;
            }
            else if (flightRules is VFRThenIFRFlightRule)
            {
                m_FlightRuleType = FlightRulesType.VfrThenIfr;
            }

            RaisePropertyChanged(() => SelectedFlightRules);
        }

        public MvvmModuleWrapperView MvvmFoundationChildWindow
        {
            get => _mvvmFoundationChildWindow;
            // The old window's Exit subscription is removed before Set replaces the field, because
            // the getter still returns the old window at that point. The check against the new
            // value keeps the subscription when the same window is assigned again.
            set
            {
                if (MvvmFoundationChildWindow?.ExitHandler != null && !object.Equals(MvvmFoundationChildWindow, value))
                {
                    MvvmFoundationChildWindow.ExitHandler.Exit -= CloseMvvmFoundationChildWindow;
                }

                var valueSet = Set(() => MvvmFoundationChildWindow, ref _mvvmFoundationChildWindow, value);

                // The new window's Exit is hooked only when Set reports a change, so the same
                // window never gets a second subscription.
                if (valueSet && MvvmFoundationChildWindow?.ExitHandler != null)
                {
                    MvvmFoundationChildWindow.ExitHandler.Exit += CloseMvvmFoundationChildWindow;
                }
            }
        }

        public FlightRulesType SelectedFlightRules
        {
            get => m_FlightRuleType;
            // Every assignment, even of the current value, is passed to the controller and raises
            // a change.
            set
            {
                // The warning is shown only for the change from VfrThenIfr to Ifr, as the route
                // may no longer fit.
                if (m_FlightRuleType.Equals(FlightRulesType.VfrThenIfr) && value.Equals(FlightRulesType.Ifr))
                {
                    CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "Flight Rules has changed. Please verify route before uploading flight.", FlightDataController?.FlightSpec?.UniqueId);
                }

                m_FlightRuleType = value;
                FlightDataController.SetFlightRulesForFlight(m_FlightRuleType);
                RaisePropertyChanged(() => SelectedFlightRules);
            }
        }

        public bool IsMvvmFoundationChildWindowOpen
        {
            get => _isMvvmFoundationChildWindowOpen;
            set => Set(() => IsMvvmFoundationChildWindowOpen, ref _isMvvmFoundationChildWindowOpen, value);
        }

        /// <summary>
        /// Setting the window first hooks its Exit handler before the open flag is raised.
        /// </summary>
        private void OpenMvvmFoundationChildWindow(MvvmModuleWrapperView wrappperView)
        {
            MvvmFoundationChildWindow = wrappperView;
            IsMvvmFoundationChildWindowOpen = true;
        }

        /// <summary>
        /// Used as the Exit handler. Clearing the window unhooks this handler through the property
        /// setter.
        /// </summary>
        private void CloseMvvmFoundationChildWindow(object sender)
        {
            MvvmFoundationChildWindow = null;
            IsMvvmFoundationChildWindowOpen = false;
        }

        public System.Windows.Controls.UserControl PopupLayoutChildWindowControl
        {
            get => _popupLayoutChildWindowControl;
            // The open flag follows the content only when Set reports a change: a non-null control
            // opens the popup and null closes it.
            set
            {
                var valueSet = Set(() => PopupLayoutChildWindowControl, ref _popupLayoutChildWindowControl, value);

                if (valueSet)
                {
                    IsPopupLayoutChildWindowOpen = value != null;
                }
            }
        }

        /// <summary>
        /// Assigning null closes the popup through the setter. The second line sets the flag again
        /// in case the control was already null and the setter made no change.
        /// </summary>
        private void CloseLayoutPopup()
        {
            PopupLayoutChildWindowControl = null;
            IsPopupLayoutChildWindowOpen = PopupLayoutChildWindowControl != null;
        }

        /// <summary>
        /// Must run before any layout command is queried, because their can-execute methods call
        /// _layoutHandler directly. The flight's unique ID is passed to the handler as the banner
        /// ID.
        /// </summary>
        internal void Insert(ILayoutHandler layoutHandler)
        { 
            _layoutHandler = layoutHandler;
            _layoutHandler.InsertBannerId(FlightDataController.FlightSpec.UniqueId);
        }

        /// <summary>
        /// The property returns a new command each time it is read, built on the two methods below.
        /// </summary>
        public RelayCommand CommandOpenPopupLoadLayout => new RelayCommand(CommandOpenPopupLoadLayoutExecute, CommandOpenPopupLoadLayoutCanExecute);

        private bool CommandOpenPopupLoadLayoutCanExecute()
        {
            return _layoutHandler.CanLoadLayout();
        }

        private void CommandOpenPopupLoadLayoutExecute()
        {
            // Checks again so that a direct call does nothing when the handler refuses.
            if (!CommandOpenPopupLoadLayoutCanExecute()) return;

            // The popup view model is kept in a field so the Closing handler can unhook itself
            // from the same instance.
            popupLoadViewModel = _layoutHandler.CreatePopupLoadLayoutViewModel();
            popupLoadViewModel.Closing += HandleLoadLayoutPopupResult;
            PopupLayoutChildWindowControl = new PopupLoadLayoutView(popupLoadViewModel);
        }

        /// <summary>
        /// The Closing subscription is removed first so the popup view model keeps no reference to
        /// this handler. A confirmed result makes the chosen layout active by name, and the popup
        /// closes whatever the result.
        /// </summary>
        private void HandleLoadLayoutPopupResult(EPopupResult result, ILayout layout)
        {
            popupLoadViewModel.Closing -= HandleLoadLayoutPopupResult;

            if (result == EPopupResult.Confirmed)
            {
                _layoutHandler.SetActiveLayout(layout.Name);
            }
            CloseLayoutPopup();
        }

        public bool IsPopupLayoutChildWindowOpen
        {
            get => _isPopupLayoutChildWindowOpen;
            set => Set(() => IsPopupLayoutChildWindowOpen, ref _isPopupLayoutChildWindowOpen, value);
        }

        public RelayCommand CommandOpenPopupSaveLayout => new RelayCommand(CommandOpenPopupSaveLayoutExecute, CommandOpenPopupSaveLayoutCanExecute);

        private bool CommandOpenPopupSaveLayoutCanExecute()
        {
            return _layoutHandler.CanSaveLayout();
        }

        private void CommandOpenPopupSaveLayoutExecute()
        {
            if (!CommandOpenPopupSaveLayoutCanExecute()) return;

            popupSaveLayoutViewModel = _layoutHandler.CreatePopupSaveLayoutViewModel();
            popupSaveLayoutViewModel.Closing += HandleSaveLayoutPopupResult;
            PopupLayoutChildWindowControl = new PopupSaveLayoutView(popupSaveLayoutViewModel);
        }

        /// <summary>
        /// On confirmation the handler is asked to raise its capture event under the entered name.
        /// The popup closes for every result.
        /// </summary>
        private void HandleSaveLayoutPopupResult(EPopupResult result, string name)
        {
            popupSaveLayoutViewModel.Closing -= HandleSaveLayoutPopupResult;

            if (result == EPopupResult.Confirmed)
            {
                _layoutHandler.RaiseEventLayoutReadyToCapture(name);
            }

            CloseLayoutPopup();
        }

        public RelayCommand CommandResetCurrentLayout => new RelayCommand(CommandResetCurrentLayoutExecute, CommandResetCurrentLayoutCanExecute);

        private bool CommandResetCurrentLayoutCanExecute()
        {
            return _layoutHandler.CanResetCurrentLayout();
        }

        /// <summary>
        /// Resetting is delegated entirely to the layout handler, behind the same guard.
        /// </summary>
        private void CommandResetCurrentLayoutExecute()
        {
            if (!CommandResetCurrentLayoutCanExecute()) return;

            _layoutHandler.ResetCurrentLayout();
        }

        public RelayCommand CommandOpenPopupDeleteLayout => new RelayCommand(CommandOpenPopupDeleteLayoutExecute, CommandOpenPopupDeleteLayoutCanExecute);
       
        private bool CommandOpenPopupDeleteLayoutCanExecute()
        {
            return _layoutHandler.CanDeleteCurrentLayout();
        }

        /// <summary>
        /// Deletes the current layout directly. Despite the command name, no popup is shown here.
        /// </summary>
        private void CommandOpenPopupDeleteLayoutExecute()
        {
            if (!CommandOpenPopupDeleteLayoutCanExecute()) return;

            _layoutHandler.DeleteCurrentLayout();
        }

        /// <summary>
        /// The three launch commands are built once with their can-execute predicates. Their
        /// getters return these fields, so they stay null until this method has run.
        /// </summary>
        private void InitializeCommands()
        {
            m_LaunchEropsEtopsAltsCommand = new RelayCommand(LaunchEropsEtopsAlts, DoLaunchEropsEtopsAltsCanExecute);
            m_LaunchPDPPlanningCommand =  new RelayCommand(LaunchPDPPlanning, DoLaunchPDPPlanningCanExecute);
            m_LaunchRiskAssessmentCommand = new RelayCommand(LaunchRiskAssessment, DoLaunchRiskAssessment_CanExecute);
        }

        public RelayCommand<EAirport> LaunchAirportInfoCommand
        {
            get
            {
                // The command is created on first read and reused. It passes the current user, the
                // airport's identifier and the departure date to the controller.
                return launchAirportInfoCommand ?? (launchAirportInfoCommand = new RelayCommand<EAirport>((airport) =>
                    {
                        FlightDataController.RaiseLaunchAirportInformationAsChildWindow(user, airport.Identifier, DepartureDate);
                        return;
                    }));
            }
        }

        #region ModuleFunctionOpen
        /// <summary>
        /// Unpacks user, ICAO code and time from the event args, resolves the airport information
        /// module from the module container by its localized name, and asks it for a child-window
        /// view. The view is then hosted through OpenMvvmFoundationChildWindow.
        /// </summary>
        private void LaunchAirportInformationAsChildWindow(object sender, EventArgs eventArgs)
        {
            LaunchAirportInformationAsChildWindowEventArgs e = (LaunchAirportInformationAsChildWindowEventArgs)eventArgs;
            if(e == null)
            {
                return;
            }

            IModuleRunAsChildWindowSpecification moduleSpecification = ModuleContainer.Modules.Resolve<UIInfrastructure.Interfaces.IModuleSpecification>(WPFModule.AirportInformation.Resources.LocalizedText.ModuleName) as IModuleRunAsChildWindowSpecification;

            MvvmModuleWrapperView wrapperView = moduleSpecification.CreateChildWindowView(e.User, e.ICAO, e.Time);

            OpenMvvmFoundationChildWindow(wrapperView);
        }
        #endregion

        public RelayCommand GuideNavigationCommand
        {
            get;
            set;
        }

        public RelayCommand LaunchEropsEtopsAltsCommand
        {
            get
            {
                return m_LaunchEropsEtopsAltsCommand;
            }
        }

        public RelayCommand LaunchPDPPlanningCommand
        {
            get
            {
                return m_LaunchPDPPlanningCommand;
            }
        }

        public RelayCommand LaunchRiskAssessmentCommand
        {
            get
            {
                return m_LaunchRiskAssessmentCommand;
            }
        }

        public RelayCommand UpdatePDFDocumentsCommand
        {
            get
            {
                // Created on first read. Running it tells both the ATC and dispatch previews that
                // new data is available.
                if (m_UpdatePDFDocumentsCommand == null)
                {
                    m_UpdatePDFDocumentsCommand = new RelayCommand(() =>
                    {
                        ATCViewModel.PreviewItem.SignalNewDataAvailable();
                        DispatchViewModel.PreviewItem.SignalNewDataAvailable();

                    });
                }
                return m_UpdatePDFDocumentsCommand;
            }
        }

        public RelayCommand CreateNextLegCommand
        {
            get
            {
                if (m_CreateNextLegCommand == null)
                {
                    m_CreateNextLegCommand = new RelayCommand(() =>
                    {
                        CreateNextLeg();
                    },
                    () => { return CreateNextLegCommandCanExecute; });
                }
                return m_CreateNextLegCommand;
            }
        }
        

        /// <summary>
        /// True only when a controller and a flight log exist, the flight is valid, and the
        /// controller is in its idle state. A valid flight outside the idle state still gives
        /// false.
        /// </summary>
        public bool CreateNextLegCommandCanExecute
        {
            get
            {
                if (FlightDataController == null) return false;
                if (FlightDataController.FlightLog == null) return false;

                bool result = FlightDataController.IsFlightValid();

                if (!(FlightDataController.State is SelnoTix.Controller.FlightDataController.FlightDataControllerIdleState))
                    result = false;

                return result;
            }
        }

        public RelayCommand CreateRWASinglePointCommand
        {
            get
            {
                if (m_CreateRWASinglePointCommand == null)
                {
                    m_CreateRWASinglePointCommand = new RelayCommand(ExecuteRWASinglePoint, CanExecuteRWASinglePoint);
                }
                return m_CreateRWASinglePointCommand;
            }
        }

        /// <summary>
        /// Runs the single-point analysis on whichever of the two runway analysis view model types
        /// is present, and does nothing for any other type.
        /// </summary>
        private void ExecuteRWASinglePoint()
        {
            var garneRixAnalysisVM = RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel;
            if (garneRixAnalysisVM != null)
            {
                garneRixAnalysisVM.DoSinglePointRunwayAnalysis();
            }
            var apgAnalysisVM = RunwayAnalysisViewModel as APGRunwayAnalysisViewModel;
            if (apgAnalysisVM != null)
            {
                apgAnalysisVM.DoSinglePointRunwayAnalysis();
            }
        }
      
        /// <summary>
        /// Offline mode disables the command. Otherwise the GarneRix view model's flag decides,
        /// then the APG one's, and any other type gives false.
        /// </summary>
        private bool CanExecuteRWASinglePoint()
        {
            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled) return false;
            var garneRixAnalysisVM = RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel;
            if (garneRixAnalysisVM != null)
            {
                return garneRixAnalysisVM.CanExecuteRWASinglePoint;
            }
            var apgAnalysisVM = RunwayAnalysisViewModel as APGRunwayAnalysisViewModel;
            return (apgAnalysisVM != null) && apgAnalysisVM.CanExecuteRWASinglePoint;
        }

        public RelayCommand CreateRWATLRCommand
        {
            get
            {
                if (m_CreateRWATLRCommand == null)
                {
                    m_CreateRWATLRCommand = new RelayCommand(ExecuteTLRReport, CanExecuteTLRReport);
                }
                return m_CreateRWATLRCommand;
            }
        }

        /// <summary>
        /// The view model is cast directly here. CanExecuteTLRReport returns false unless it is the
        /// GarneRix type, which keeps this call from running on other types.
        /// </summary>
        private void ExecuteTLRReport()
        {
            (RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel).CreateTLReport();
        }

        /// <summary>
        /// Only the GarneRix view model can produce this report. Offline mode or any other view
        /// model type gives false.
        /// </summary>
        private bool CanExecuteTLRReport()
        {
            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled) return false;
            var garneRixAnalysisVM = RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel;
            return (garneRixAnalysisVM != null) && garneRixAnalysisVM.CanExecuteTLRReport;
        }

        public RelayCommand CreateAdvancedRWACommand
        {
            get
            {
                if (m_CreateAdvancedRWACommand == null)
                {
                    m_CreateAdvancedRWACommand = new RelayCommand(ExecuteAdvancedAnalysis, CanExecuteAdvancedAnalysis);
                }
                return m_CreateAdvancedRWACommand;
            }
        }

        private void ExecuteAdvancedAnalysis()
        {
            try
            {
                var garneRixAnalysisVM = RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel;
                // A missing GarneRix view model is reported to the user and logged as a critical
                // error, and nothing is thrown. Any exception from the analysis itself is handled
                // the same way.
                if(garneRixAnalysisVM == null)
                {
                    CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "An error occurred during Advanced Runway Analysis. For troubleshooting details, please refer to the log file.", FlightDataController?.FlightSpec?.UniqueId);
                    m_log.CriticalError("An error occurred during Advanced Runway Analysis. AnalysisViewModel is null.");
                    return;
                }
               
                
                // Exceptions thrown here go to the catch below, so the command never passes them
                // on to the caller.
                garneRixAnalysisVM.DoAdvancedRWAnalysis();
                
            }
            catch(Exception ex)
            {
                CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "An error occurred during Advanced Runway Analysis. For troubleshooting details, please refer to the log file.", FlightDataController?.FlightSpec?.UniqueId);
                m_log.CriticalError("An error occurred during Advanced Runway Analysis.", ex);
            }
        }

        /// <summary>
        /// Same gate as the TLR report: not offline, and a GarneRix view model that allows the
        /// advanced analysis.
        /// </summary>
        private bool CanExecuteAdvancedAnalysis()
        {
            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled) return false;
            var garneRixAnalysisVM = RunwayAnalysisViewModel as GarneRixRunwayAnalysisViewModel;
            return (garneRixAnalysisVM != null) && garneRixAnalysisVM.CanExecuteAdvancedAnalysis;
        }

        /// <summary>
        /// Created on first read. The integer parameter is passed unchanged to SetSummaryZoomValue,
        /// and there is no can-execute predicate.
        /// </summary>
        public RelayCommand<int> SetSummaryZoomValueCommand
        {
            get
            {
                if (m_SetSummaryZoomValueCommand == null)
                {
                    m_SetSummaryZoomValueCommand = new RelayCommand<int>(SetSummaryZoomValue);
                }
                return m_SetSummaryZoomValueCommand;
            }
        }

        public string CompanyFuelAlias { get; private set; }
        public string HoldingFuelAlias { get; private set; }
        public string ExtraFuelAlias { get; private set; }

        /// <summary>
        /// Builds the next leg from the current flight log and stamps it with the controller's
        /// program version. Raising the edit event then hands the new flight on for editing.
        /// </summary>
        private void CreateNextLeg()
        {
            var nextFlight = CreateNextLegFlight(FlightDataController.FlightLog);
            nextFlight.ApplicationVersion = FlightDataController.PPS8ProgramVersion;
            RaiseEditFlightEvent(nextFlight);
        }
    }
}
