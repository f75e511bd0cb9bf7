/*
 * Builds the route-planning view model that connects one flight data controller to five route data
 * controllers (destination, first and second alternate, take-off alternate and PDP) and to the map
 * preview. The constructor stores the flight controller and module, subscribes to the flight
 * controller's events and calls initialize, which creates each route controller, wires its route
 * events to the matching SpecificRouteTypeModel, and then creates those models. Flight controller
 * events drive map redraws and preview signals, and ETOPS circle events arrive as string tags
 * carried in the sender argument. A flight specification change clears PDP state and selected
 * alternate routes, may switch back to the first tab, and then posts property notifications and
 * CanExecute re-queries to the UI dispatcher. ChangeAircraft turns the aircraft's ETOPS
 * certificates into up to three circle captions.
 */
using AS.WPF;
using SelnoTix.FlightPlanning.View;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIUtilities.Preview_Control;
using CErrorController;
using ConfigurationUtilities;
using DevExpress.Xpf.Docking;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls.Map;
using ASRibbonContextPageGroup = SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using CommonServiceLocator;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class RouteViewModel : ASViewModelBase, FlightPlanningViewBaseClasses.Interface.IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        #region Constructor
        /// <summary>
        /// Order matters here: the field must be set before initialize, because initialize passes
        /// m_FlightDataController, not the parameter, to every route data controller it builds.
        /// </summary>
        public RouteViewModel(CFlightDataController controller, IModule module)
        {
            {
                // The module is stored before initialize runs, since each SpecificRouteTypeModel
                // created there receives m_module.
                this.m_FlightDataController = controller;
                this.m_module = module;
                this.m_FlightDataController.FlightSpecificationChanged += this.OnFlightSpecChanged;
                this.initialize(controller);
                // The command only forwards the airport item picked in the PDP list to
                // DoPDPAirportSelectedInList.
                this.m_PDPAirportSelectedInListCommand = new RelayCommand<NewAirportDisplayItem>((a) =>
                {
                    this.DoPDPAirportSelectedInList(a);
                });
                // These subscriptions route the controller's calculation, log, map and ETOPS
                // events to the handlers below; they are attached to this controller instance for
                // the life of the view model.
                this.m_FlightDataController.CalculationStarted += this.m_FlightDataController_CalculationStarted;
                this.m_FlightDataController.CalculationEnded += this.m_FlightDataController_CalculationEnded;
                this.m_FlightDataController.FlightLogChanged += this.m_flightDataController_FlightLogChanged;
                this.m_FlightDataController.ShowRouteOnMapChanged += this.m_flightDataController_ShowRouteOnMapChanged;
                this.m_FlightDataController.TemporaryMapItemsCollectionChanged += this.m_FlightDataController_TemporaryMapItemsCollectionChanged;
                this.m_FlightDataController.DraftRoutesCollectionChanged += this.m_FlightDataController_DraftRoutesCollectionChanged;
                this.m_FlightDataController.CustomEtopsCircleChanged += this.m_FlightDataController_CustomETOPSCircleChanged;
                this.m_FlightDataController.TemporaryEtopsCircleChanged += this.m_FlightDataController_TemporaryETOPSCircleChanged;
                // Permanent ETOPS circles start enabled; a temporary circle event turns them off
                // and an EnableETOPSCircles tag turns them back on.
                this.m_ShowOnMapETOPSCirclesEnabled = true;
                // FlightDataController returns the field set above, so this configuration lookup
                // depends on the assignment at the top of the constructor.
                this.m_ShouldIncludeBelowMinReqRwyLengthAirportsInList = ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.AirportBelowMinReqRwyLengthVisibleBool;

                // The FIR border flag takes its starting value from the user's map URL settings
                // rather than a fixed default.
                IMapUrlSettings mapSettings = ConfigurationHelper.GetMapUrlSettings(FlightDataController.User);
                this.m_ShouldShowFIRBorders = mapSettings.DefaultShowFIRMap;

            }
        }
        #endregion

        #region るでいタ Public Interface

        #region てうゅろ Fields and Properties
        /// <summary>
        /// The setter only swaps the field; event handlers attached in the constructor stay on the
        /// controller that was passed in there.
        /// </summary>
        public CFlightDataController FlightDataController
        {
            get { return this.m_FlightDataController; }
            set { this.m_FlightDataController = value; }
        }


        /// <summary>
        /// Minimum Length of the Runway needed for this Takeoff for the current flight
        /// </summary>
        public ASLength MinimumRunwayLength
        {
            get
            {
                // The null-conditional passes a null type to
                // FlightViewModel.GetMinimumRunwayLength when no aircraft is set, so that method
                // decides the result for a flight without an aircraft.
                return FlightViewModel.GetMinimumRunwayLength(FlightDataController.Aircraft?.Type);
            }
        }

        /// <summary>
        /// ChangeAircraft passes an already formatted string into this pattern, and a string
        /// argument ignores the ### specifier, so 120 minutes gives "120 minutes" and 90.5 gives
        /// "90.5 minutes".
        /// </summary>
        private string baseString = "{0:###} minutes";

        #region Etops Circle settings

        /// <summary>
        /// Readonly, so the object used as a lock target cannot be replaced after construction.
        /// </summary>
        private readonly object m_ProgressLock = new object();
        /// <summary>
        /// Shared with the two ETOPS handlers: CustomEtopsCircleChanged sets it true and
        /// TemporaryEtopsCircleChanged sets it false through the ShowOnMapETOPSCirclesEnabled
        /// property.
        /// </summary>
        private bool m_ShowOnMapETOPSCirclesEnabled = true;

        private bool TemporaryShowOnMapETOPSCircle0
        {
            get; set;
        }
        #endregion

        #endregion

        private object m_NatTracksLock = new object();

        /// <summary>
        /// Single-engine-operations airports are shown by default.
        /// </summary>
        private bool m_ShouldShowSingleEngineOpsAirports= true;

        /// <summary>
        /// ETP points are shown on the map by default.
        /// </summary>
        private bool m_ShowOnMapETPPoints = true;

        #region PDP point element

        /// <summary>
        /// Command for recalculating flight with a new pdp point as requested by user
        /// </summary>
        private RelayCommand m_CalculatePDPPointCommand;

        #endregion PDP point element


        #region Private Methods

        private void m_FlightDataController_CalculationEnded(object sender, EventArgs e)
        {
        }

        private void m_FlightDataController_CalculationStarted(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// The preview is rebuilt first and only then signalled, so whoever reacts to the signal
        /// finds the new temporary items already in place.
        /// </summary>
        private void m_FlightDataController_TemporaryMapItemsCollectionChanged(object sender, EventArgs e)
        {
            this.RefreshPreview();
            this.PreviewItem.SignalNewDataAvailable();
        }

        /// <summary>
        /// Draft route changes only signal new data and do not rebuild the preview the way
        /// temporary map items do.
        /// </summary>
        private void m_FlightDataController_DraftRoutesCollectionChanged(object sender, EventArgs e)
        {
            this.PreviewItem.SignalNewDataAvailable();
        }

        /// <summary>
        /// The sender carries a string tag naming what changed; a null, non-string or empty sender
        /// is ignored. The checks are separate ifs, so every tag that matches runs its branch, and
        /// each branch ends with a map redraw.
        /// </summary>
        private void m_FlightDataController_CustomETOPSCircleChanged(object sender, EventArgs e)
        {
            if (sender != null)
            {
                var s = sender as string;
                if (!string.IsNullOrEmpty(s))
                {
                    // The SetETOPSCircles tag only redraws, leaving the enabled flag as it is.
                    if(s == nameof(FlightDataController.SetETOPSCircles))
                    {
                        RefreshPreview();
                    }
                    // EnableETOPSCircles undoes the switch-off done by a temporary circle event
                    // before redrawing.
                    if (s == nameof(FlightDataController.EnableETOPSCircles))
                    {
                        ShowOnMapETOPSCirclesEnabled = true;
                        RefreshPreview();
                    }
                    // Property tags are compared with the class-and-property string built by
                    // PropertyNameHelper, so the sender must send exactly that form and not the
                    // bare property name.
                    if (s == PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => ShowOnMapETOPSCircle1))
                    {
                        RaisePropertyChanged(() => ShowOnMapETOPSCircle1);
                        RefreshPreview();
                    }
                    if (s == PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => ShowOnMapETOPSCircle2))
                    {
                        RaisePropertyChanged(() => ShowOnMapETOPSCircle2);
                        RefreshPreview();
                    }
                    if (s == PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => ShowOnMapETOPSCircleCustom))
                    {
                        RaisePropertyChanged(() => ShowOnMapETOPSCircleCustom);
                        RefreshPreview();
                    }
                    if (s == PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => ShowETOPSCustom))
                    {
                        RaisePropertyChanged(() => ShowETOPSCustom);
                        RefreshPreview();
                    }

                }
            }
        }


        /// <summary>
        /// Only the SetETOPSCircles tag is handled. The event arguments must be
        /// TemporaryEtopsCircleChangedEventArgs, because they carry the temporary circle data
        /// handed to the RefreshPreview overload.
        /// </summary>
        private void m_FlightDataController_TemporaryETOPSCircleChanged(object sender, EventArgs e)
        {
            if (sender != null)
            {
                var s = sender as string;
                if (!string.IsNullOrEmpty(s))
                {
                    if (s == nameof(FlightDataController.SetETOPSCircles))
                    {
                        var args = e as TemporaryEtopsCircleChangedEventArgs;
                        // Any other argument type, or null, throws here before any state is
                        // changed.
                        if(args == null) { throw new ArgumentNullException("The temporary Etops circle changed argument is missing or not of type TemporaryEtopsCircleChangedEventArgs"); }

                        // The permanent circles are switched off before the refresh runs, and they
                        // stay off until an EnableETOPSCircles tag arrives through
                        // CustomEtopsCircleChanged.
                        ShowOnMapETOPSCirclesEnabled = false;
                        RefreshPreview(args);
                    }
                }
            }
        }

        /// <summary>
        /// Showing or hiding the route on the map needs a full preview redraw.
        /// </summary>
        private void m_flightDataController_ShowRouteOnMapChanged(object sender, EventArgs e)
        {
            this.RefreshPreview();
        }

        /// <summary>
        /// The preview is signalled on every log change, even when the new log is null.
        /// </summary>
        private void m_flightDataController_FlightLogChanged(object sender, EventArgs e)
        {
            s_Log.Debug("RouteViewModel - FlightLogChanged from FlightDataController");
            PreviewItem.SignalNewDataAvailable();
            if (m_FlightDataController.FlightLog != null)
            {
                // Any stops at the first matching entry, so several SID/STAR warnings in one log
                // still produce one message, tagged with the flight's unique id when there is one.
                if (m_FlightDataController.FlightLog.PPSErrorWarnings.Any(c => c == PPSErrorWarning.Route_Probably_Not_Usable_SID_STAR))
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.warning, "Calculation with specific SID/STAR failed", m_FlightDataController?.FlightSpec?.UniqueId);
            }
            // Re-raised after each log change so that controls bound to the PDP calculation
            // command query CanExecute again.
            CalculatePDPPointCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The clearing work runs only when the sender's exact runtime type is
        /// CThreadedFlightDataController; GetType equality excludes subclasses and a null sender.
        /// The dispatcher block at the end runs for every sender.
        /// </summary>
        private void OnFlightSpecChanged(object Sender, EventArgs e)
        {
            if (Sender != null && Sender.GetType() == typeof(CThreadedFlightDataController))
            {
                // PDP state is cleared when the flight is not a PDP planning flight, or when a
                // recalculation or a reset is pending.
                if (!m_FlightDataController.FlightSpec.IsPDPPlanningFlight || m_FlightDataController.FlightSpec.NeedPDPPlanningReCalc || m_FlightDataController.FlightSpec.NeedPDPPlanningReset)
                {
                    if (PDPModel != null)
                    {
                        // Clearing with false removes the selected routes without restoring the
                        // previously selected airport, which the reset branch below does.
                        PDPModel?.ClearRoutes(false); // Remove selected routes etc.
                        // This is different to clear()
                        if (!m_FlightDataController.FlightSpec.NeedPDPPlanningReCalc)
                        {
                            // The error message is kept while a recalculation is pending, so the
                            // user still sees why the recalculation is needed.
                            PDPModel.Parent.PDPErrorString = string.Empty; //reset the error message
                        }

                        if (m_FlightDataController.FlightSpec.NeedPDPPlanningReset)
                        {
                            // A reset clears a second time with true, which also restores the
                            // previously selected airport.
                            PDPModel?.ClearRoutes(true); //Remove selected routes and update with previously selected airport
                            PDPModel.Parent.PDPErrorString = string.Empty; //reset the error message
                            // The flag is consumed here so the next specification change does not
                            // repeat the reset.
                            m_FlightDataController.FlightSpec.NeedPDPPlanningReset = false;

                            // Marking the PDP calculation as not started lets the calculation flow
                            // begin again for the reset flight.
                            HasPDPPointCalculationBeenStarted = false;

                        }
                    }
                }


                // Alternate routes whose airport has been cleared by the new specification are
                // deselected.
                RemoveSelectedRoutes();


                // switch to default tab in case current tab has become irrelevant
                SpecificRouteTypeModel viewModel = this.ActiveViewModel;
                // The tab is moved to index 0, the destination tab, only when destination is not
                // active and the current tab is neither PDP nor a destination list and has no
                // destination airport. For example, an alternate 1 tab whose airport was just
                // removed switches back to the destination tab.
                if (viewModel != null && m_DestinationActive == false && !(viewModel.RouteDataController is CPDPRouteDataController) && viewModel.RouteDataController.IsDestinationRoutes == false && viewModel.RouteDataController.DestinationAirport == null)
                {
                    this.RadTabItemIndex = 0;
                }

            }
            // BeginInvoke queues the notifications on the UI dispatcher and returns at once, so
            // bindings and CanExecute checks run on the UI thread after this handler ends,
            // whatever thread raised the event.
            GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
            {
                this.RaisePropertyChanged(() => this.ShowAlternate1Routes);
                this.RaisePropertyChanged(() => this.ShowAlternate2Routes);
                this.RaisePropertyChanged(() => this.ShowDepartureAlternateRoutes);
                this.RaisePropertyChanged(() => this.ShowPDPAlternateRoutes);
                // Raised even when the value may be unchanged, so that the binding reads the PDP
                // airport again.
                this.RaisePropertyChanged(() => this.SelectedPDPAirport);       // running to triiger the binding
                this.RaisePropertyChanged(() => this.PDPPointName);             // running to triiger the binding
                this.RaisePropertyChanged(() => this.ShouldUseIsolatedAerodromeProcedure);
                // Each route type's auto-route command is re-queried because its availability may
                // change with the new specification.
                this.DestinationModel.GenerateAutoRoute.RaiseCanExecuteChanged();
                this.Alternate1Model.GenerateAutoRoute.RaiseCanExecuteChanged();
                this.Alternate2Model.GenerateAutoRoute.RaiseCanExecuteChanged();
                this.DepartureAlternateModel.GenerateAutoRoute.RaiseCanExecuteChanged();
                this.PDPModel.GenerateAutoRoute.RaiseCanExecuteChanged();
                this.CalculatePDPPointCommand.RaiseCanExecuteChanged();
                
                this.RaisePropertyChanged(() => this.AircraftWithSETSelected);
            }));
        }


        /// <summary>
        /// Clears Alternates or Departure alternate routes from the map
        /// </summary>
        private void RemoveSelectedRoutes()
        {
            if (Alternate1Model?.RouteDataController != null && Alternate1Model.RouteDataController.DestinationAirport == null)
                Alternate1Model.SelectedRoute = null;

            if (Alternate2Model?.RouteDataController != null && Alternate2Model.RouteDataController.DestinationAirport == null)
                Alternate2Model.SelectedRoute = null;

            if (DepartureAlternateModel?.RouteDataController != null && DepartureAlternateModel.RouteDataController.DestinationAirport == null)
                DepartureAlternateModel.SelectedRoute = null;
        }

        #endregion Private Methods

        /// <summary>
        /// Used for lazy loading of route alternatives as a tab change does not trigger the usual routeallowed-flow
        /// </summary>
        public int RadTabItemIndex
        {
            // The setter raises a change on every assignment, even when the value is the same.
            get { return m_RadTabItemIndex; }
            set
            {
                m_RadTabItemIndex = value;
                this.RaisePropertyChanged(() => this.RadTabItemIndex);
            }
        }

        #region Initalizations
        /// <summary>
        /// The feature configuration is read once and shared by all five route controllers. The
        /// event lambdas read the model properties when an event fires, not when they subscribe,
        /// and the models are only created at the end, so route events raised before this method
        /// returns would reach a null model.
        /// </summary>
        private void initialize(CFlightDataController controller)
        {
            var feature = ConfigurationHelper.GetConfiguration(controller.User).Features;

            // A reclearance flight gets CRIFDestinationRouteDataController and any other flight
            // gets CDestinationRouteDataController; both are wired the same way afterwards.
            if (controller.FlightSpec.IsReclearenceFlight)
            {
                m_DestinationRouteController = new CRIFDestinationRouteDataController(controller.User, this.m_FlightDataController, feature);
                m_DestinationRouteController.RoutesAvailable += (routes) =>
                {
                    this.OnRoutesUpdated(DestinationModel, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
                };
                m_DestinationRouteController.UpdatingRoutes += (r) =>
                {
                    this.OnUpdatingRoutes(DestinationModel, r);
                };
                m_DestinationRouteController.RouteUpdateCompleted += (a, b) =>
                {
                    this.OnRouteUpdateCompleted(DestinationModel);
                };
                // Vertical profile optimization events are subscribed only for the destination
                // controller; the alternate and PDP controllers are not wired for them.
                m_DestinationRouteController.VerticalProfileOptimizationEnded += this.m_DestinationRouteController_VerticalProfileOptimizationEnded;
                m_DestinationRouteController.VerticalProfileOptimizationFailed += this.m_DestinationRouteController_VerticalProfileOptimizationFailed;
                m_DestinationRouteController.VerticalProfileOptimizationStarted += this.m_DestinationRouteController_VerticalProfileOptimizationStarted;
            }
            else
            {
                m_DestinationRouteController = new CDestinationRouteDataController(controller.User, this.m_FlightDataController, feature);
                m_DestinationRouteController.RoutesAvailable += (routes) =>
                {
                    this.OnRoutesUpdated(DestinationModel, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
                };
                m_DestinationRouteController.UpdatingRoutes += (r) =>
                {
                    this.OnUpdatingRoutes(DestinationModel, r);
                };
                m_DestinationRouteController.RouteUpdateCompleted += (a, b) =>
                {
                    this.OnRouteUpdateCompleted(DestinationModel);
                };
                m_DestinationRouteController.VerticalProfileOptimizationEnded += this.m_DestinationRouteController_VerticalProfileOptimizationEnded;
                m_DestinationRouteController.VerticalProfileOptimizationFailed += this.m_DestinationRouteController_VerticalProfileOptimizationFailed;
                m_DestinationRouteController.VerticalProfileOptimizationStarted += this.m_DestinationRouteController_VerticalProfileOptimizationStarted;
            }

            // The alternate, take-off alternate and PDP controllers get the same three route
            // events as the destination, each bound to its own model.
            m_Alternate1RouteDataController = new CAlternate1RouteDataController(controller.User, this.m_FlightDataController, feature);
            m_Alternate1RouteDataController.RoutesAvailable += (routes) =>
            {
                this.OnRoutesUpdated(Alternate1Model, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
            };
            m_Alternate1RouteDataController.UpdatingRoutes += (r) =>
            {
                this.OnUpdatingRoutes(Alternate1Model, r);
            };
            m_Alternate1RouteDataController.RouteUpdateCompleted += (a, b) =>
            {
                this.OnRouteUpdateCompleted(Alternate1Model);
            };

            m_Alternate2RouteDataController = new CAlternate2RouteDataController(controller.User, this.m_FlightDataController, feature);
            m_Alternate2RouteDataController.RoutesAvailable += (routes) =>
            {
                this.OnRoutesUpdated(Alternate2Model, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
            };
            m_Alternate2RouteDataController.UpdatingRoutes += (r) =>
            {
                this.OnUpdatingRoutes(Alternate2Model, r);
            };
            m_Alternate2RouteDataController.RouteUpdateCompleted += (a, b) =>
            {
                this.OnRouteUpdateCompleted(Alternate2Model);
            };

            m_DeparturealternateRouteDataController = new CTakeOffAlternateRouteDataController(controller.User, this.m_FlightDataController, feature);
            m_DeparturealternateRouteDataController.RoutesAvailable += (routes) =>
            {
                this.OnRoutesUpdated(DepartureAlternateModel, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
            };
            m_DeparturealternateRouteDataController.UpdatingRoutes += (r) =>
            {
                this.OnUpdatingRoutes(DepartureAlternateModel, r);
            };
            m_DeparturealternateRouteDataController.RouteUpdateCompleted += (a, b) =>
            {
                this.OnRouteUpdateCompleted(DepartureAlternateModel);
            };


            // The PDP controller is also the type that OnFlightSpecChanged tests for when deciding
            // whether the active tab may be reset.
            m_PDPRouteDataController = new CPDPRouteDataController(controller.User, this.m_FlightDataController, feature);
            m_PDPRouteDataController.RoutesAvailable += (routes) =>
            {
                this.OnRoutesUpdated(PDPModel, routes); //RouteUpdateCompleted is raised from CRouteDataController as it has logic inside it too 
            };
            m_PDPRouteDataController.UpdatingRoutes += (r) =>
            {
                this.OnUpdatingRoutes(PDPModel, r);
            };
            m_PDPRouteDataController.RouteUpdateCompleted += (a, b) =>
            {
                this.OnRouteUpdateCompleted(PDPModel);
            };

            // Each model wraps one controller and points back to this view model. The PDP model
            // hides the route-type selector and the show-all-company-routes option.
            DestinationModel = new SpecificRouteTypeModel(this, m_DestinationRouteController, m_module);
            Alternate1Model = new SpecificRouteTypeModel(this, m_Alternate1RouteDataController, m_module);
            Alternate2Model = new SpecificRouteTypeModel(this, m_Alternate2RouteDataController, m_module);
            DepartureAlternateModel = new SpecificRouteTypeModel(this, m_DeparturealternateRouteDataController, m_module);
            PDPModel = new SpecificRouteTypeModel(this, m_PDPRouteDataController, m_module) { VisibleRouteTypeSelector = false, VisibleShowAllTypesOfCompanyRoutes = false };
        }

        /// <summary>
        /// The command is created on first access and reused after that. The parameter must be a
        /// non-null airport, because its Identifier is read directly and passed on together with
        /// the flight's departure time.
        /// </summary>
        public RelayCommand<EAirport> LaunchAirportInfoCommand
        {
            get
            {
                if (launchAirportInfoCommand == null)
                {
                    launchAirportInfoCommand = new RelayCommand<EAirport>((airport) =>
                    {
                        FlightDataController.RaiseLaunchAirportInformationAsChildWindow(FlightDataController.User, airport.Identifier, FlightDataController.DepartureTime);
                    });
                }
                return launchAirportInfoCommand;
            }
        }
        private RelayCommand<EAirport> launchAirportInfoCommand;

        #endregion Helpers

        // Visual module
        private ASRibbonContextPageGroup m_RouteRibbonGroup;
        /// <summary>
        /// Passed to every SpecificRouteTypeModel built in initialize.
        /// </summary>
        private readonly IModule m_module;

        #region Fields and Properties

        /// This holds the radtabitem index. If 0 is destination, 1 is alt1, 2 is alt2, 3 is depalt, 4 is pdp, 
        private int m_RadTabItemIndex;

        /// <summary>
        /// When true, OnFlightSpecChanged leaves the current tab in place even if it no longer
        /// applies.
        /// </summary>
        private bool m_DestinationActive;
        private bool m_AlternateViewActive;
        private bool m_Alternate2ViewActive;
        /// <summary>
        /// Used to check if the take off alternate airport route options are active
        /// </summary>
        private bool m_TOAlternativeViewActive;

        /// <summary>
        /// Used to check if the PDP alternate airport route options are active
        /// </summary>
        private bool m_PDPAlternateViewActive;

        #region NAT Tracks
        /// <summary>
        /// Controls visibility of Eastbound NAT Tracks
        /// </summary>
        private bool m_ShouldShowEastboundNatTracks;

        /// <summary>
        /// Controls visibility of Westbound NAT Tracks
        /// </summary>
        private bool m_ShouldShowWestboundNatTracks;

        /// <summary>
        /// Controls visibility of Adequate Airports
        /// </summary>
        private bool m_ShouldShowAdequateAirports;

        /// <summary>
        /// Set in the constructor from the user's map URL settings.
        /// </summary>
        private bool m_ShouldShowFIRBorders;

        #endregion NAT Tracks

        #endregion Fields and Properties

        #region Public Functions
        /// <summary>
        /// The captions are cleared first, then filled from the certificates in the order they are
        /// enumerated: the first three fill circles 0, 1 and 2, any further ones are ignored, and
        /// missing ones leave their caption null. For example, certificates of 120 and 180 minutes
        /// give "120 minutes", "180 minutes" and null. A null aircraft clears all three captions.
        /// </summary>
        public void ChangeAircraft(EAircraft aircraft)
        {
            if (aircraft != null)
            {
                int index = 0;
                TextETOPSCircle0 = null;
                TextETOPSCircle1 = null;
                TextETOPSCircle2 = null;
                foreach (EAircraftETOPSCertification certificate in aircraft.GetEtopsCertificates())
                {
                    if (index == 0)
                    {
                        // TotalMinutes is a double, so a fractional time keeps its decimals in the
                        // caption text.
                        TextETOPSCircle0 = string.Format(baseString, certificate.EmergencyFlightTime.TimeSpan.TotalMinutes.ToString());
                    }
                    if (index == 1)
                    {
                        TextETOPSCircle1 = string.Format(baseString, certificate.EmergencyFlightTime.TimeSpan.TotalMinutes.ToString());
                    }
                    if (index == 2)
                    {
                        TextETOPSCircle2 = string.Format(baseString, certificate.EmergencyFlightTime.TimeSpan.TotalMinutes.ToString());
                    }
                    index++;
                }
            }
            else
            {
                TextETOPSCircle0 = null;
                TextETOPSCircle1 = null;
                TextETOPSCircle2 = null;
            }
        }

        #endregion Public Functions

        #region Auto Route Creation

        #endregion Auto Route Creation

        #region Etops help tooltip
        #endregion Etops help tooltip

        #region Guide

        #endregion Guide

        #region IDisposable Members

        #endregion IDisposable Members

        #endregion Public Interface

        #region るできタ Protected Interface

        /// <summary>
        /// Notifies listeners that all route types should be shown within the router framework.
        /// </summary>
        public event EventHandler m_ShowAllRouteTypesEvent = null;

        #endregion Protected Interface

        #region るできタ Private Static Interface

        #region Constants

        /// <summary>
        /// String which is displayed when searching alternate routes.
        /// </summary>
        private const string LOADING_ROUTES_STRING = "Loading routes";

        /// <summary>
        /// Identifier of the entry shown when searching alternate routes.
        /// </summary>
        private const string LOADING_ROUTES_STRING_IDENTIFIER = "routeLoad";
        #endregion Constants
        #endregion Private Static Interface

        #region るできタ Private DC Interface
        #region Fields and Properties

        /// <summary>
        /// Data controller for flights.
        /// </summary>
        private CFlightDataController m_FlightDataController;

        /// <summary>
        /// Declared as the base type; initialize picks the concrete destination controller
        /// according to the reclearance flag.
        /// </summary>
        private CRouteDataController m_DestinationRouteController;

        private CRouteDataController m_Alternate1RouteDataController;

        private CRouteDataController m_Alternate2RouteDataController;

        private CRouteDataController m_DeparturealternateRouteDataController;

        private CRouteDataController m_PDPRouteDataController;

        private bool m_HasStartedRouteProgressItem;

        /// <summary>
        /// Filled by ChangeAircraft, one caption per certificate slot, or null when that slot has
        /// no certificate.
        /// </summary>
        private string m_textETOPSCircle0;
        private string m_textETOPSCircle1;
        private string m_textETOPSCircle2;
        private string m_textCustomCircle;
        #endregion

        #region Event Listeners

        #endregion Event Listeners

        #endregion Private DC Interface

        #region るできタ Private VM Interface

        #region Fields and Properties

        /// <summary>
        /// Flag to control visibility of all airports at the side of the map
        /// </summary>
        private bool m_ShowCalculatedAirports=true;

        /// <summary>
        /// Member holding the visibility of the select items window.
        /// </summary>
        private Visibility m_SelectItemsWindowVisibility = Visibility.Hidden;
        #region Map

        /// <summary>
        /// The Focusable Window which contains the Map.
        /// </summary>
        private PreviewItem_MapView m_MapView;

        /// <summary>
        /// Preview item
        /// </summary>
        private ASPreviewItem m_PreviewItem;

        private AirportManager m_AirportManagerInstance;

        private Location m_MapCenter;

        private int m_MapZoomLevel;

        private ObservableCollection<ASMapLine> m_RouteLines;

        private ObservableCollection<ASMapLine> m_OrganizedTrackLines;

        private ObservableCollection<ASMapPoint> m_AirportPoints;

        private ObservableCollection<ASMapEllipse> m_MapEllipses;

        private ObservableCollection<ASMapitem> m_OrganizedTrackPoints;

        private ObservableCollection<ASMapPoint> m_Waypoints;

        private List<MapPolygon> m_Airspaces;

        /// <summary>
        /// Should airports that cannot be used as take off or landing alternates be shown in the list
        /// </summary>
        protected bool m_ShouldIncludeBelowMinReqRwyLengthAirportsInList;
        #endregion Map

        #region PDP point Logic
        private string m_PDPErrorString;

        private string m_PDPAirportSearchText;

        /// <summary>
        /// Created in the constructor and bound to the PDP airport list.
        /// </summary>
        private RelayCommand<NewAirportDisplayItem> m_PDPAirportSelectedInListCommand;

        /// <summary>
        /// Control if the route calc is ongoing for PDP. Is needed as background route calc triggers Allowed_To_Use_Routes
        /// which has logic to chart airport to AD procedure.
        /// 
        /// Meanwhile the concurrent AD route calculcation result is evaluated and sent to user if PDP calc was not just completed
        /// </summary>
        private bool m_PdpCalculationInProgress;
        #endregion PDP point Logic
        #endregion Fields and Properties

        #region Public Interface
        #endregion Public Interface

        #region るできタ Private Interface
        #endregion

        #region るできタ Private Subroutines

        #endregion Private Subroutines

        #region Event Handlers



        #region VerticalErrorsToolTip

        #endregion VerticalErrorsToolTip

        #endregion Event Handlers


        #endregion Private VM Interface
    }

}
