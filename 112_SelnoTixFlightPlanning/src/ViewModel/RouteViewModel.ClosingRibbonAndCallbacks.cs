/*
 * Handles teardown, ribbon construction and route-controller callbacks for the route view model.
 * OnClose detaches handlers from the flight data controller and each route data controller,
 * disposes those controllers and closes the five route-type models, then hides the ribbon group
 * and disposes the map view. CreateRibbon builds a Routing context group whose buttons bind
 * through ActiveViewModel, which picks one SpecificRouteTypeModel from five view-active flags. The
 * callbacks share m_ProgressLock and m_HasStartedRouteProgressItem: OnUpdatingRoutes opens one
 * shared load item, OnRouteUpdateCompleted closes it once generation has stopped, and
 * OnRoutesUpdated refills a model on the UI dispatcher and auto-selects through OnSelectRoute,
 * which writes the choice into the flight data controller.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIUtilities.Preview_Control;
using CErrorController;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.Utility.WelnoRex;
using FlightPlanningSystem.Messages;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Threading;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Controls;
using Telerik.Windows.Controls.Map;
using Route = SelnoTix.Domain.ASRoute.Route;
using SelnoTix.Utility;

namespace SelnoTix.FlightPlanning.ViewModel
{
    // Inside the namespace, so that it is not hidden by the namespace SelnoTix.Configuration.
    using Configuration = ASConfiguration.EApplication;

    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        public override void OnClose()
        {
            base.OnClose();
           

            // The preview element is disposed only when it implements IDisposable; the reference
            // is cleared either way, so the closed view model no longer holds the element.
            if (m_PreviewItem != null && m_PreviewItem.UIElement != null && m_PreviewItem.UIElement is IDisposable)
            {
                (m_PreviewItem.UIElement as IDisposable).Dispose();
            }
            m_PreviewItem = null;

            // Handlers are removed from the flight data controller before the models are set to
            // null below, so later events from that controller no longer run these methods.
            // m_FlightDataController is not null-checked here, so it must still be set when
            // OnClose runs.
            m_FlightDataController.FlightSpecificationChanged                 -= OnFlightSpecChanged;
            m_FlightDataController.CalculationStarted                         -= m_FlightDataController_CalculationStarted;
            m_FlightDataController.CalculationEnded                           -= m_FlightDataController_CalculationEnded;
            m_FlightDataController.FlightLogChanged                           -= m_flightDataController_FlightLogChanged;
            m_FlightDataController.ShowRouteOnMapChanged                      -= m_flightDataController_ShowRouteOnMapChanged;
            m_FlightDataController.TemporaryMapItemsCollectionChanged         -= m_FlightDataController_TemporaryMapItemsCollectionChanged;


            // Each route controller is null-checked, so OnClose works when a controller is absent,
            // and each one is disposed only after its handlers have been removed.
            if (m_DestinationRouteController != null)
            {
                m_DestinationRouteController.UpdatingRoutes                   -= (r) => OnUpdatingRoutes(DestinationModel, r);
                m_DestinationRouteController.RouteUpdateCompleted             -= (o, e) => OnRouteUpdateCompleted(DestinationModel);
                // The vertical profile optimization handlers are attached to the destination
                // controller only; the alternate and PDP controllers below carry just the route
                // events.
                m_DestinationRouteController.VerticalProfileOptimizationEnded -= m_DestinationRouteController_VerticalProfileOptimizationEnded;
                m_DestinationRouteController.VerticalProfileOptimizationFailed-= m_DestinationRouteController_VerticalProfileOptimizationFailed;
                m_DestinationRouteController.VerticalProfileOptimizationStarted -= m_DestinationRouteController_VerticalProfileOptimizationStarted;
                m_DestinationRouteController.Dispose();
            }

            if (m_Alternate1RouteDataController != null)
            {
                m_Alternate1RouteDataController.RoutesAvailable               -= (routes) => OnRoutesUpdated(Alternate1Model, routes);
                m_Alternate1RouteDataController.UpdatingRoutes                -= (r) => OnUpdatingRoutes(Alternate1Model, r);
                m_Alternate1RouteDataController.RouteUpdateCompleted          -= (o, e) => OnRouteUpdateCompleted(Alternate1Model);
                m_Alternate1RouteDataController.Dispose();
            }

            if (m_Alternate2RouteDataController != null)
            {
                m_Alternate2RouteDataController.RoutesAvailable               -= (routes) => OnRoutesUpdated(Alternate2Model, routes);
                m_Alternate2RouteDataController.UpdatingRoutes                -= (r) => OnUpdatingRoutes(Alternate2Model, r);
                m_Alternate2RouteDataController.RouteUpdateCompleted          -= (o, e) => OnRouteUpdateCompleted(Alternate2Model);
                m_Alternate2RouteDataController.Dispose();
            }

            if (m_DeparturealternateRouteDataController != null)
            {
                m_DeparturealternateRouteDataController.RoutesAvailable       -= (routes) => OnRoutesUpdated(DepartureAlternateModel, routes);
                m_DeparturealternateRouteDataController.UpdatingRoutes        -= (r) => OnUpdatingRoutes(DepartureAlternateModel, r);
                m_DeparturealternateRouteDataController.RouteUpdateCompleted  -= (o, e) => OnRouteUpdateCompleted(DepartureAlternateModel);
                m_DeparturealternateRouteDataController.Dispose();
            }
            
            if (m_PDPRouteDataController != null)
            {
                m_PDPRouteDataController.RoutesAvailable                      -= (routes) => OnRoutesUpdated(PDPModel, routes);
                m_PDPRouteDataController.UpdatingRoutes                       -= (r) => OnUpdatingRoutes(PDPModel, r);
                m_PDPRouteDataController.RouteUpdateCompleted                 -= (o, e) => OnRouteUpdateCompleted(PDPModel);
                m_PDPRouteDataController.Dispose();
            }

            // The fields are cleared after all disposals, so later code in this instance sees null
            // rather than a disposed controller.
            m_DeparturealternateRouteDataController = null;
            m_DestinationRouteController            = null;
            m_Alternate1RouteDataController         = null;
            m_Alternate2RouteDataController         = null;
            m_PDPRouteDataController                = null;

            // Each model is closed before its property is set to null. Doing these in the reverse
            // order would call OnClose on null and throw NullReferenceException. For the same
            // reason, a second OnClose on this instance would fail at this point.
            DestinationModel.OnClose();
            Alternate1Model.OnClose();
            Alternate2Model.OnClose();
            DepartureAlternateModel.OnClose();
            PDPModel.OnClose();

            DestinationModel = null;
            Alternate1Model = null;
            Alternate2Model = null;
            DepartureAlternateModel = null;
            PDPModel = null;


            // Dropping the map collections means the closed view model no longer holds map items.
            m_AirportPoints = null;
            m_RouteLines = null;
            m_Waypoints = null;
            m_MapEllipses = null;

            // The ribbon group is only hidden; it is not removed from any ribbon, and its items
            // are not cleared.
            if (m_RouteRibbonGroup != null)
            {
                m_RouteRibbonGroup.Visibility = Visibility.Hidden;
            }

            // The map view is set to null after disposal, so it is disposed at most once through
            // this field.
            if (m_MapView != null)
            {
                m_MapView.Dispose();
                m_MapView = null;
            }
        }



        /// <summary>
        /// Shows a busy box through the MVVM Light messenger while the destination controller
        /// optimizes the vertical profile. The Ended and Failed handlers close it again by sending
        /// ShouldShow = false.
        /// </summary>
        private void m_DestinationRouteController_VerticalProfileOptimizationStarted(object sender, EventArgs e)
        {
            Messenger.Default.Send(new BusyBoxMessage {ShouldShow = true, Message = "Optimizing vertical profile. \nThis may take a while. Please wait.", Title = "Vertical  optimizer" });
        }

        private void m_DestinationRouteController_VerticalProfileOptimizationFailed(object sender, EventArgs e)
        {
            Messenger.Default.Send(new BusyBoxMessage { ShouldShow = false });
            // The busy box is closed before the modal message box appears, so the failure is
            // reported without a busy indicator left showing.
            MessageBox.Show("Vertical profile optimization failed", "Vertical optimier", MessageBoxButton.OK, MessageBoxImage.Hand);
        }

        private void m_DestinationRouteController_VerticalProfileOptimizationEnded(object sender, EventArgs e)
        {
            Messenger.Default.Send(new BusyBoxMessage { ShouldShow = false });

            // The flag is set through BeginInvoke on the UI dispatcher. This queues the change
            // rather than running it inline, so it is applied on the UI thread whatever thread
            // raised the event.
            DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
            {
                m_FlightDataController.VerticalProfileOptimizationEnabled = true;
            }));
        }

        #region Ribbon

        /// <summary>
        /// Builds a collapsed Routing context group holding one Route page. Each command binding
        /// uses this view model as Source and a path through ActiveViewModel, so the buttons act on
        /// whichever route-type model is active; while ActiveViewModel is null those paths resolve
        /// to no command. The optional flightPlanGroup and chartsGroup are appended after the
        /// page's own two groups, in that order, and are skipped when null.
        /// </summary>
        public ASRibbonContextPageGroup CreateRibbon(ARibbonGroup flightPlanGroup = null, ARibbonGroup chartsGroup = null)
        {
            // Create (and customize) the ribbon group we contain our items within
            ASRibbonContextPageGroup mainGroup = new ASRibbonContextPageGroup
            {
                Header        = "Routing",
                ContextColor  = Colors.LightBlue,
                Visibility = Visibility.Collapsed
            };

          
            ARibbonPage routePage = new ARibbonPage("Route", false);
        
            ARibbonGroup menuGroup = new ARibbonGroup("Route");
            ARibbonGroup routeGroup = new ARibbonGroup("Auto route");

            ARibbonBigButtonItem fastRoutingButton = new ARibbonBigButtonItem
            {
                Text            = "Launch Fast Routing",
                LargeImage      =  BitmapLoader.Instance.Load("FastRouting.png"),
                CommandBinding  = new Binding("ActiveViewModel.GenerateFastRoutingRouteCommand") { Source = this },
                ToolTip         = "CTRL + F"
            };

            ARibbonBigButtonItem createRouteButton = new ARibbonBigButtonItem
            {
                Text                = Strings.FetchRoutesCommand_Title,
                LargeImage          = BitmapLoader.Instance.Load("RefreshRoutes.png"),
                CommandBinding      = new Binding("ActiveViewModel.FetchRoutesCommand") { Source = this },
                ToolTip             = Strings.FetchRoutesCommand_Shortcut + Environment.NewLine + Strings.FetchRoutesCommand_Tooltip                        
            };

            ARibbonBigButtonItem refreshCompareRouteButton = new ARibbonBigButtonItem
            {
                Text            = Strings.RouteCompareCommand_Title,
                LargeImage      = BitmapLoader.Instance.Load("Refresh-Route-Compare.png"),
                CommandBinding  = new Binding("ActiveViewModel.StartRouteCompareCommand") { Source = this },
                ToolTip         = Strings.RouteCompareCommand_Tooltip
            };

            ARibbonBigButtonItem addRouteButton = new ARibbonBigButtonItem
            {
                Text            = "Create New Route",
                LargeImage      = BitmapLoader.Instance.Load("New Route.png"),
                CommandBinding  = new Binding("ActiveViewModel.CreateNewRouteCommand") { Source = this },
                ToolTip         = "CTRL + N"
            };

            // This is the only button with a parameter binding: SaveRouteCommand receives the
            // active model's FlightSelectedRoute as its parameter.
            ARibbonBigButtonItem saveRouteButton = new ARibbonBigButtonItem
            {
                Text            = "Save Route",
                LargeImage      = BitmapLoader.Instance.Load("Save Route.png"),
                CommandBinding  = new Binding("ActiveViewModel.SaveRouteCommand") { Source = this },
                CommandParameterBinding = new Binding("ActiveViewModel.FlightSelectedRoute") { Source = this },
                ToolTip         = "CTRL + S"
            };

            ARibbonBigButtonItem generateRouteButton = new ARibbonBigButtonItem
            {
                Text = "Custom Auto Route",
                LargeImage = BitmapLoader.Instance.Load("Generate Autoroute.png"),
                CommandBinding = new Binding("ActiveViewModel.GenerateAutoRoute") { Source = this },
                ToolTip = "CTRL + G"
            };

            // These five buttons go into the Route group in this order. The Custom Auto Route
            // button goes into the Auto route group instead, after the optional risk assessment
            // button.
            menuGroup.Items.Add(fastRoutingButton);
            menuGroup.Items.Add(createRouteButton);
            menuGroup.Items.Add(refreshCompareRouteButton);
            menuGroup.Items.Add(addRouteButton);
            menuGroup.Items.Add(saveRouteButton);

            // The license is checked once, while the ribbon is built. A license change afterwards
            // neither adds nor removes the risk assessment button.
            if (EnableRiskAssessment())
            {
                ARibbonBigButtonItem launchRiskAssessment = new ARibbonBigButtonItem
                {
                    Text = "Risk Assessment",
                    LargeImage = BitmapLoader.Instance.Load("RiskAssessment.png"),
                    CommandBinding = new Binding("ActiveViewModel.LaunchRiskAssessment") { Source = this }
                };
                routeGroup.Items.Add(launchRiskAssessment);
            }

            routeGroup.Items.Add(generateRouteButton);

            routePage.Groups.Add(menuGroup);
            routePage.Groups.Add(routeGroup);

            if (flightPlanGroup != null)
            {
                routePage.Groups.Add(flightPlanGroup);
            }

            if (chartsGroup != null)
            {
                routePage.Groups.Add(chartsGroup);
            }

            mainGroup.Pages.Add(routePage);

            return mainGroup;
        }

        /// <summary>
        /// Returns true only when the flight data controller and its User exist, a license is found
        /// for that user, the license has LicensedModules, and RiskAssessment compares equal to
        /// true. A null at any of these steps gives false, and so does a RiskAssessment that is not
        /// true.
        /// </summary>
        private bool EnableRiskAssessment()
        {
            if (m_FlightDataController == null || m_FlightDataController.User == null) return false;

            var userLicense = Configuration.GenericInstance.GetUserLicenseManager().GetUserLicense(m_FlightDataController.User, true);
            if(userLicense != null && userLicense.LicensedModules != null  && userLicense.LicensedModules.RiskAssessment == true)
            {
                return true;
            }

            return false;
        }

        #endregion Ribbon

        #region Callback methods
        /// <summary>
        /// Runs when a route controller finishes a fetch. Under m_ProgressLock, the same lock
        /// OnUpdatingRoutes takes, it clears the model's download flag and ends the manual route
        /// load items and the AUTO_ROUTE_LOAD item for the flight's Gufi. It also ends the shared
        /// routes load item once generation has stopped. A null model returns before any of this
        /// happens.
        /// </summary>
        public void OnRouteUpdateCompleted(SpecificRouteTypeModel model)
        {
            lock (m_ProgressLock)
            {
                if (model == null) { return; }

                model.IsRouteDownloadInProgress = false;
                // RaiseCanExecuteChanged is queued to the UI dispatcher, so the fetch command
                // re-evaluates CanExecute on the UI thread after IsRouteDownloadInProgress has
                // been cleared.
                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() => { model.FetchRoutesCommand.RaiseCanExecuteChanged(); }));

                // One load item is ended for each manual route invocation item of this model's
                // controller. Each key is MANUAL_ROUTE_LOAD_TEMPLATE formatted with the item's
                // Description.
                foreach (var invocationItem in model.RouteDataController.GetManualRouteInvocationItems())
                {
                    ASLoadHelper.LoadEnded(string.Format(SpecificRouteTypeModel.MANUAL_ROUTE_LOAD_TEMPLATE, invocationItem.Description), FlightDataController.FlightSpec.Gufi);
                }

                ASLoadHelper.LoadEnded($"AUTO_ROUTE_LOAD", FlightDataController.FlightSpec.Gufi);

                // The shared item ends only when one was started and the destination, Alternate1,
                // Alternate2 and departure alternate controllers all report no generation in
                // progress. Example: if the destination controller completes while Alternate1 is
                // still generating, the item stays open until Alternate1's completion reaches this
                // check. Resetting the flag lets the next OnUpdatingRoutes start a new item.
                if (m_HasStartedRouteProgressItem &&
                    (!m_DestinationRouteController.IsRouteGenerationInProgress() &&
                     !m_Alternate1RouteDataController.IsRouteGenerationInProgress() &&
                     !m_Alternate2RouteDataController.IsRouteGenerationInProgress() &&
                     !m_DeparturealternateRouteDataController.IsRouteGenerationInProgress()))
                {
                    ASLoadHelper.LoadEnded(LOADING_ROUTES_STRING_IDENTIFIER, FlightDataController.FlightSpec.Gufi);
                    m_HasStartedRouteProgressItem = false;
                }
            }
        }

        /// <summary>
        /// Writes a route chosen in one of the five models into the matching selected-route
        /// property of the flight data controller, matching models by reference. The write is
        /// skipped when the sender sets IgnoreRouteSelection or the route equals the one already
        /// held. UpdateAdditionalSidStarDistances runs at the end of every call, including skipped
        /// ones.
        /// </summary>
        public void OnSelectRoute(EFlightRoute route, SpecificRouteTypeModel sender)
        {
            if (!sender.IgnoreRouteSelection)
            {
                if (sender == DestinationModel)
                {
                    if (route != m_FlightDataController.SelectedRoute)
                    {
                        sender.UpdateFlightRulesForRoute(route);

                        // For a PDP planning flight with a PDP enroute alternate, replacing an
                        // existing destination route sets the reset flag and a warning and clears
                        // the PDP routes. A first selection, where SelectedRoute is still null, or
                        // a null route skips this block.
                        if (m_FlightDataController.FlightSpec.IsPDPPlanningFlight && 
                            m_FlightDataController.FlightSpec.PDPEnrouteAlternateAirport != null && 
                            route != null && 
                            m_FlightDataController.SelectedRoute != null)
                        {
                            // If the DEST, and we are planning for PDP
                            m_FlightDataController.FlightSpec.NeedPDPPlanningReset = true;
                            m_FlightDataController.SetPDPWarning("Destination Route changed");
                            PDPModel.ClearRoutes(true);
                            RaisePropertyChanged(() => PDPPointName);
                        }
                        // SelectedRoute is assigned only after the PDP check, because that check
                        // tests the previous value for null.
                        m_FlightDataController.SelectedRoute = route;

                        if (route != null && !string.IsNullOrEmpty(route.ATCRoute))
                        {
                            PerformanceReportLogger.Start(m_FlightDataController.FlightSpec.Gufi, PerformanceActionType.General, $"Select route - '{route.ATCRoute}'", "");
                        }

                        // For company routes, the filing option is copied from the route onto the
                        // flight spec, and a warning is sent when the option is on. After any
                        // destination change, HasInitialFlightLevelBeenSet is cleared.
                        if (route != null && route.RouteSource != null && route.RouteSource.Equals(Domain.ASRoute.Entity.ERouteSource.CompanyRouteSource))
                        {
                            m_FlightDataController.FlightSpec.UseSpecifiedATCRoutingForFiling = route.UseSpecifiedATCRoutingForFiling;
                            if (route.UseSpecifiedATCRoutingForFiling == true)
                                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Company routing selected has been fetched with <Use specified ATC ROUTING for Filing> option ticked ON", m_FlightDataController?.FlightSpec?.UniqueId);
                        }
                        m_FlightDataController.HasInitialFlightLevelBeenSet = false;

                    }
                }
                else if (sender == Alternate1Model)
                {
                    // The alternate branches only update flight rules, the selection and the
                    // performance log. The PDP and company-route handling of the destination
                    // branch does not apply here.
                    if (route != m_FlightDataController.SelectedRouteToAlternate1)
                    {
                        sender.UpdateFlightRulesForRoute(route);
                        m_FlightDataController.SelectedRouteToAlternate1 = route;

                        if (route != null && !string.IsNullOrEmpty(route.ATCRoute))
                        {
                            PerformanceReportLogger.Start(m_FlightDataController.FlightSpec.Gufi, PerformanceActionType.General, $"Select ALT1 route - '{route.ATCRoute}'", "");
                        }
                    }
                }

                else if (sender == Alternate2Model)
                {
                    if (route != m_FlightDataController.SelectedRouteToAlternate2)
                    {
                        sender.UpdateFlightRulesForRoute(route);
                        m_FlightDataController.SelectedRouteToAlternate2 = route;

                        if (route != null && !string.IsNullOrEmpty(route.ATCRoute))
                        {
                            PerformanceReportLogger.Start(m_FlightDataController.FlightSpec.Gufi, PerformanceActionType.General, $"Select ALT2 route - '{route.ATCRoute}'", "");
                        }
                    }
                }

                else if (sender == DepartureAlternateModel)
                {
                    if (route != m_FlightDataController.SelectedRouteToDAlternate)
                    {
                        sender.UpdateFlightRulesForRoute(route);
                        m_FlightDataController.SelectedRouteToDAlternate = route;

                        if (route != null && !string.IsNullOrEmpty(route.ATCRoute))
                        {
                            PerformanceReportLogger.Start(m_FlightDataController.FlightSpec.Gufi, PerformanceActionType.General, $"Select DALT route - '{route.ATCRoute}'", "");
                        }
                    }
                }
                else if (sender == PDPModel)
                {
                    if (route != m_FlightDataController.SelectedRouteToPDPEnrouteAlternate)
                    {
                        sender.UpdateFlightRulesForRoute(route);
                        // The as cast yields null for a route that is not an EPDPRoute, so such a
                        // route clears the PDP selection instead of throwing.
                        m_FlightDataController.SelectedRouteToPDPEnrouteAlternate = route as Domain.ASRoute.Route_entities.EPDPRoute;
                    }
                }
            }

            m_FlightDataController.UpdateAdditionalSidStarDistances();
        }

        /// <summary>
        /// Runs when a controller starts fetching. Under m_ProgressLock, only the first caller
        /// starts the shared indeterminate load item; the flag stops later callers from starting
        /// duplicates until OnRouteUpdateCompleted resets it. The model is then marked as
        /// downloading, and its routes matching routeTypeFlags are removed. A null model affects
        /// only the shared progress item.
        /// </summary>
        public void OnUpdatingRoutes(SpecificRouteTypeModel model, RouteTypeFlags routeTypeFlags)
        {
            lock (m_ProgressLock)
            {
                if (!m_HasStartedRouteProgressItem)
                {
                    m_HasStartedRouteProgressItem = true;
                    ASLoadHelper.StartManualIndeterminateLoad(LOADING_ROUTES_STRING_IDENTIFIER, LOADING_ROUTES_STRING, FlightDataController.FlightSpec.Gufi);
                }

                if (model != null)
                {
                    model.IsRouteDownloadInProgress = true;
                    model.RemoveRoutes(routeTypeFlags);
                }
            }
        }

        /// <summary>
        /// All work is queued to the UI dispatcher, so the model's collections change on the UI
        /// thread. The PDP model and a null route list are ignored. Otherwise the model's routes
        /// are replaced. Outside mid-air planning, DefaultRoute is then selected through
        /// OnSelectRoute, or the first available route when DefaultRoute is null. During mid-air
        /// planning nothing is auto-selected.
        /// </summary>
        public void OnRoutesUpdated(SpecificRouteTypeModel model, IEnumerable<EFlightRoute> routes)
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
            {
                bool isMidAirPlanning = false;
                if (model == PDPModel) return;
                if (routes == null)
                {
                    return;
                }

                model.ClearRoutes();
                if (m_FlightDataController != null) { isMidAirPlanning = m_FlightDataController.IsMidAirPlanning; }
                // In mid-air planning the sequence is materialized with ToList first, so AddRoutes
                // receives a list fixed at this moment rather than a lazy sequence.
                if (isMidAirPlanning)
                    model.AddRoutes(routes.ToList());
                else
                    model.AddRoutes(routes);


                var selectedRoute = model.DefaultRoute ?? model.AvailableRoutes.FirstOrDefault();

                if (selectedRoute != null && isMidAirPlanning==false)
                {
                    OnSelectRoute(selectedRoute, model);
                }
            }));
        }

        /// <summary>
        /// Shows a wait cursor for the duration of the call and hands the route to the sender's
        /// route data controller. A null route returns early, but still inside the using block, so
        /// the cursor is restored either way.
        /// </summary>
        public void ValidateRoute(EFlightRoute route, SpecificRouteTypeModel sender)
        {
            using (new WindowWaitCursor())
            {
                if (route == null) { return; }

                sender.RouteDataController.ValidateRoute(route);
            }
        }

        /// <summary>
        /// Each of these is true when the flight data controller holds the corresponding ALT1, ALT2
        /// or DALT value. They read m_FlightDataController without a null check.
        /// </summary>
        public bool ShowAlternate1Routes
        {
            get { return m_FlightDataController.ALT1 != null; }
        }
        public bool ShowAlternate2Routes
        {
            get { return m_FlightDataController.ALT2 != null; }
        }
        public bool ShowDepartureAlternateRoutes
        {
            get { return m_FlightDataController.DALT != null; }
        }

        /// <summary>
        /// Returns the model for the first set flag, checked in the order destination, Alternate1,
        /// Alternate2, departure alternate, PDP, or null when no flag is set. Several flags can be
        /// true at once, and the earlier flag wins: with both AlternateViewActive and
        /// PDPAlternateViewActive true, Alternate1Model is returned.
        /// </summary>
        public SpecificRouteTypeModel ActiveViewModel
        {
            get
            {
                if (DestinationViewActive)
                {
                    return DestinationModel;
                }
                else if (AlternateViewActive)
                {
                    return Alternate1Model;
                }
                else if (Alternate2ViewActive)
                {
                    return Alternate2Model;
                }
                else if (TOAlternateViewActive)
                {
                    return DepartureAlternateModel;
                }
                else if (PDPAlternateViewActive)
                {
                    return PDPModel;
                }

                return null;
            }
        }

        public bool DestinationViewActive
        {
            get { return m_DestinationActive; }
            set 
            { 
                m_DestinationActive = value;
                // This raises DestinationModel as well as DestinationViewActive, unlike the
                // sibling setters; keyboard focus moves to the newly active model.
                RaisePropertyChanged(() => DestinationViewActive);
                RaisePropertyChanged(() => DestinationModel);
                RaisePropertyChanged(() => ActiveViewModel);
                Infrastructure.Utility.KeyboardEventListener.Instance.SetFocusedUiObject(m_module, ActiveViewModel);
            }
        }

        public bool AlternateViewActive
        {
            get { return m_AlternateViewActive; }
            set
            {
                m_AlternateViewActive = value;
                RaisePropertyChanged(() => AlternateViewActive);
                // ActiveViewModel is raised by every view-active setter, because it is derived
                // from these flags and has no setter of its own.
                RaisePropertyChanged(() => ActiveViewModel);
                Infrastructure.Utility.KeyboardEventListener.Instance.SetFocusedUiObject(m_module, ActiveViewModel);
            }
        }

        public bool Alternate2ViewActive
        {
            get { return m_Alternate2ViewActive; }
            set
            {
                m_Alternate2ViewActive = value;
                RaisePropertyChanged(() => Alternate2ViewActive);
                RaisePropertyChanged(() => ActiveViewModel);
                Infrastructure.Utility.KeyboardEventListener.Instance.SetFocusedUiObject(m_module, ActiveViewModel);
            }
        }

        /// <summary>
        /// This setter and the PDP setter do not move keyboard focus to the active model, unlike
        /// the destination and alternate setters.
        /// </summary>
        public bool TOAlternateViewActive
        {
            get { return m_TOAlternativeViewActive; }
            set
            {
                m_TOAlternativeViewActive = value;
                RaisePropertyChanged(() => TOAlternateViewActive);
                RaisePropertyChanged(() => ActiveViewModel);
            }
        }

        public bool PDPAlternateViewActive
        {
            get { return m_PDPAlternateViewActive; }
            set
            {
                m_PDPAlternateViewActive = value;
                RaisePropertyChanged(() => PDPAlternateViewActive);
                RaisePropertyChanged(() => ActiveViewModel);
            }
        }

        public Location MapCenter
        {
            get { return m_MapCenter; }
            set
            {
                m_MapCenter = value;
                // These two setters raise by string name rather than by expression, so renaming
                // either property means updating its string as well.
                RaisePropertyChanged("MapCenter");
            }
        }

        public int MapZoomLevel
        {
            get { return m_MapZoomLevel; }
            set
            {
                m_MapZoomLevel = value;
                RaisePropertyChanged("MapZoomLevel");
            }
        }

        public Visibility SelectItemsWindowVisibility
        {
            get { return m_SelectItemsWindowVisibility; }
            set
            {
                m_SelectItemsWindowVisibility = value;
                RaisePropertyChanged(() => SelectItemsWindowVisibility);
            }
        }

        #endregion CollectionChangedCallbacks
    }
}
