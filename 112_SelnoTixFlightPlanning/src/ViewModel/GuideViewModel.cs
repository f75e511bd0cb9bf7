/*
 * Drives the step-by-step guide of the flight planning screen: a row of guide items (Flight Data,
 * Route, Crew, Fuel, Mass & Balance, Border Intersection, Dispatch) whose view models are
 * registered from outside, reached by Ctrl+digit shortcuts, next/previous commands or direct
 * navigation. Every navigation path goes through the SelectedGuideItemIndex setter, which asks the
 * current view model for permission, shows the compulsory-alternate dialogs, triggers controller
 * calculations and tells every view model about the new selection. As an observer of the flight
 * data controller, it refreshes the validation icons of visited or force-checked items when the
 * flight spec or flight log changes.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanning.Exceptions;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.WelnoRex;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using Infrastructure.Utility;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class GuideViewModel : ASViewModelBase, IDisposable, IGuideItemViewModel, IObserver
    {
        /// <summary>
        /// Upper bound used only by NextGuideItemCommand; the setter separately ignores any index
        /// that has no registered view model.
        /// </summary>
        private static int NUMBER_OF_GUIDE_ITEMS = 6;
        /// <summary>
        /// Logger for the warnings written when a view model throws during navigation or
        /// validation.
        /// </summary>
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(GuideViewModel));

        private CFlightDataController controller;
        /// <summary>
        /// View models keyed by guide item; an index with no entry here cannot be selected, because
        /// the SelectedGuideItemIndex setter returns early for it.
        /// </summary>
        private Dictionary<GuideItemTypes, IGuideEnabledViewModel> guideViewModels;
        /// <summary>
        /// The visual guide items (title, tooltip, four icon variants, visibility, validation
        /// state) that the view binds to through GuideItems.
        /// </summary>
        private Dictionary<GuideItemTypes, GuideItem> guideItems;
        /// <summary>
        /// Pre-filled with false for all seven item types, so lookups by key in the setter and in
        /// the validation loops never miss for those types; an item becomes true on its first
        /// selection.
        /// </summary>
        private Dictionary<GuideItemTypes, bool> visitedItems;
        /// <summary>
        /// Types whose validation state is refreshed on controller events even if the user has
        /// never visited them.
        /// </summary>
        private ISet<GuideItemTypes> forceChecks;
        /// <summary>
        /// Optional callbacks, keyed by item type, that run once, the first time that item is
        /// selected.
        /// </summary>
        private Dictionary<GuideItemTypes, System.Action> viewActivators;

        private GuideItemTypes m_SelectedGuideItem;
        private RelayCommand nextGuideItemCommand;
        private RelayCommand prevGuideItemCommand;
        private RelayCommand<GuideItemTypes> guideNavigationCommand;
        private IModule m_module;

        #region Constructor

        public GuideViewModel(CFlightDataController controller, IModule module)
        {
            // Must be set first: InitializeGuideItems passes m_module to the keyboard listener.
            m_module = module;

            // Created before subscribing, so the guard in Update sees a non-null dictionary if a
            // notification arrives.
            this.forceChecks = new HashSet<GuideItemTypes>();
            this.guideViewModels = new Dictionary<GuideItemTypes, IGuideEnabledViewModel>();

            this.controller = controller;
            // Three controller events feed Update: a spec change and a validation request both
            // revalidate visited items, and a log change refreshes them with its own loop.
            this.controller.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
            this.controller.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            this.controller.Subscribe(this, CFlightDataController.RequestGuideItemValidation);
            this.viewActivators = new Dictionary<GuideItemTypes, System.Action>();
            // Order matters: the visited map must exist before initializeFirstSelected rewrites
            // its FlightData entry, and guideItems must exist before that method sets the
            // FlightData icon state.
            initializeVisistedDictionary();
            InitializeGuideItems();
            initializeFirstSelected();
            // Keyboard focus starts on the FlightData item, matching the initial selection.
            KeyboardEventListener.Instance.SetFocusedUiObject(module, GuideItemTypes.FlightData);
        }

        /// <summary>
        /// Sets the backing field directly instead of going through the setter, so no view model is
        /// notified and no activator runs for FlightData; FlightData is marked visited at once, so
        /// any FlightData activator registered later never runs either.
        /// </summary>
        private void initializeFirstSelected()
        {
            m_SelectedGuideItem = GuideItemTypes.FlightData;
            guideItems[GuideItemTypes.FlightData].ValidationState = FlightPlanningViewBaseClasses.Validation.ValidationState.InProgress;
            // Remove then Add replaces the false placed by initializeVisistedDictionary with true.
            visitedItems.Remove(GuideItemTypes.FlightData);
            visitedItems.Add(GuideItemTypes.FlightData, true);
        }

        /// <summary>
        /// Builds the seven guide items in display order and registers Ctrl+digit shortcuts for
        /// them. Each tooltip number is guideItems.Count + 1 read before that item's Add, so
        /// FlightData gets "CTRL + 1", Route 2, Crew 3, Fuel 4, Mass &amp; Balance 5, Border
        /// Intersection 6 and Dispatch 7.
        /// </summary>
        private void InitializeGuideItems()
        {
            guideItems = new Dictionary<GuideItemTypes, GuideItem>();

            string fileName = "FlightInfo.png";
            guideItems.Add(GuideItemTypes.FlightData, new GuideItem("Flight Data", String.Format("Input Flight Data (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            fileName = "Route.png";
            guideItems.Add(GuideItemTypes.Route, new GuideItem("Route", String.Format("Select or Create Route Data (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            fileName = "Crew.png";
            guideItems.Add(GuideItemTypes.Crew, new GuideItem("Crew", String.Format("Input Crew Data (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            fileName = "Fuel.png";
            guideItems.Add(GuideItemTypes.Fuel, new GuideItem("Fuel", String.Format("Input Fuel Data (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            fileName = "MassAndBalance.png";
            guideItems.Add(GuideItemTypes.MassAndBalance, new GuideItem("Mass & Balance", String.Format("Mass & Balance (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            fileName = "BorderIntersection.png";
            // The Border Intersection item is always added but is hidden when the user is not
            // licensed, so it keeps number 6 and Dispatch stays at 7.
            GuideItem borderIntersection = new GuideItem("Border Intersection", String.Format("Border Intersection (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage));
            if (!SelnoTix.Domain.BorderIntersection.Managers.BorderIntersectionManager.IsLicensed(controller.User))
            {
                borderIntersection.Visible = false;
            }
            guideItems.Add(GuideItemTypes.BorderIntersection, borderIntersection);

            fileName = "Dispatch.png";
            guideItems.Add(GuideItemTypes.Dispatch, new GuideItem("Dispatch", String.Format("Dispatch (CTRL + {0})", guideItems.Count + 1), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.BlueImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.GreyscaleImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.RedImage), BitmapLoader.Instance.LoadImageSource(fileName, ImageCategory.AmberImage)));

            // One shortcut character per item: with seven items the keys are '1' to '7'.
            List<char> keys = new List<char>();
            for (int i = 0; i < guideItems.Count; i++)
            {
                keys.Add((i + 1).ToString()[0]); // num 1 - numItems use char enum
            }

            // Ctrl plus one of these digits calls CtrlKeyPressed for this module.
            KeyboardEventListener.Instance.BeginListening(keys.ToArray(), true, CtrlKeyPressed, m_module, m_module, null);
        }

        /// <summary>
        /// Turns the pressed digit into a zero-based index: key "3" gives 3 - 1 = 2, which the
        /// setter treats as the GuideItemTypes value 2. The setter's own checks apply, so a digit
        /// for an unregistered item does nothing.
        /// </summary>
        private void CtrlKeyPressed(object sender, KeyDownEventArgs e)
        {
            int newGuide = Convert.ToInt16(e.Key.ToString()) - 1;
            SelectedGuideItemIndex = newGuide;
        }

        /// <summary>
        /// Adds one false entry for each item type; entries are later flipped to true and never set
        /// back to false.
        /// </summary>
        private void initializeVisistedDictionary()
        {
            visitedItems = new Dictionary<GuideItemTypes, bool>();
            visitedItems.Add(GuideItemTypes.FlightData, false);
            visitedItems.Add(GuideItemTypes.Crew, false);
            visitedItems.Add(GuideItemTypes.Route, false);
            visitedItems.Add(GuideItemTypes.Fuel, false);
            visitedItems.Add(GuideItemTypes.MassAndBalance, false);
            visitedItems.Add(GuideItemTypes.BorderIntersection, false);
            visitedItems.Add(GuideItemTypes.Dispatch, false);
        }

        #endregion Constructor

        #region Public methods

        /// <summary>
        /// Created on first read and then cached. Moves one step forward; if the next index has no
        /// registered view model, the setter ignores it and the selection stays put instead of
        /// skipping ahead.
        /// </summary>
        public ICommand NextGuideItemCommand
        {
            get
            {
                if (nextGuideItemCommand == null)
                    nextGuideItemCommand = new RelayCommand(() =>
                    {
                        if (SelectedGuideItemIndex < NUMBER_OF_GUIDE_ITEMS)
                        {
                            SelectedGuideItemIndex++;
                        }
                    }, () => SelectedGuideItemIndex != NUMBER_OF_GUIDE_ITEMS);

                return nextGuideItemCommand;
            }
        }

        /// <summary>
        /// Moves one step back. Stepping below the first item yields -1, which the setter ignores,
        /// so the selection stays on the first item.
        /// </summary>
        public ICommand PrevGuideItemCommand
        {
            get
            {
                if (prevGuideItemCommand == null)
                    prevGuideItemCommand = new RelayCommand(() =>
                    {
                        SelectedGuideItemIndex--;
                    }, () => SelectedGuideItemIndex >= 0);

                return prevGuideItemCommand;
            }
        }

        /// <summary>
        /// Jumps straight to the item passed as the command parameter, using its enum value as the
        /// index and following the same setter rules as the other navigation paths.
        /// </summary>
        public ICommand GuideNavigationCommand
        {
            get
            {
                if (guideNavigationCommand == null)
                    guideNavigationCommand = new RelayCommand<GuideItemTypes>((item) =>
                    {
                        SelectedGuideItemIndex = (int)item;
                    });

                return guideNavigationCommand;
            }
        }

        /// <summary>
        /// Index of the selected guide item, equal to the integer value of the selected
        /// GuideItemTypes member.
        /// </summary>
        public int SelectedGuideItemIndex
        {
            get
            {
                return (int)m_SelectedGuideItem;
            }
            set
            {
                // No-op when the value is the current index, is -1, or has no registered view
                // model.
                if (value == SelectedGuideItemIndex || value == -1 || !this.guideViewModels.ContainsKey((GuideItemTypes)value))
                    return;

                int oldSelectedItem = (int)m_SelectedGuideItem;

                bool allowGuideChange = true;
                try
                {
                    // A lower index counts as moving back; anything else, including forward jumps
                    // of several items, counts as moving forward for the current view model's
                    // veto.
                    if (value < oldSelectedItem)
                    {
                        allowGuideChange = this.guideViewModels[m_SelectedGuideItem].CanAcceptGuideChange(FlightPlanningViewBaseClasses.Interface.GuideItemChange.PreviousItem);
                    }
                    else
                    {
                        allowGuideChange = this.guideViewModels[m_SelectedGuideItem].CanAcceptGuideChange(FlightPlanningViewBaseClasses.Interface.GuideItemChange.NextItem);
                    }
                    // When the controller reports aircraft masses outside limits, the current view
                    // model's veto is overridden and navigation is always allowed.
                    if (!controller.AreAircraftMassesWithinLimits())
                    {
                        allowGuideChange = true;
                    }
                }
                catch (Exception e)
                {
                    m_log.Warning("Exception while asking viewmodel to allow guide change. Will allow guide change", e);
                }

                if (allowGuideChange)
                {
                    // Stores the outgoing item's own validation state before anything else, so its
                    // icon reflects how it was left even if a later check keeps the user on it.
                    guideItems[m_SelectedGuideItem].ValidationState = this.guideViewModels[m_SelectedGuideItem].GetValidationState();
                    GuideItemTypes newItem = (GuideItemTypes)value;

                    // Two dialogs in sequence: the second runs only if the first was answered Yes
                    // or did not apply. A No from either leaves the selection unchanged.
                    bool goToNewGuideItem = PerformCompulsaryAlternateCheck(m_SelectedGuideItem, newItem);
                    
                    if (goToNewGuideItem)
                    {
                        goToNewGuideItem = PerformCompulsaryAlternateRouteCheck(m_SelectedGuideItem, newItem);
                    }

                    if (goToNewGuideItem)
                    {
                        // Leaving Route while the local-flight check fails turns on the
                        // controller's missing-route warning and recalculates.
                        if (m_SelectedGuideItem == GuideItemTypes.Route && controller.FlightSpec.IsLocalFlightValid == false)
                        {
                            controller.ShowValidateLocalFlightMissingRouteWarning = true;
                            controller.PerformCalculation();
                        }
                        if (m_SelectedGuideItem == GuideItemTypes.Crew)
                        {                           
                            // Leaving Crew always triggers a recalculation.
                            controller.PerformCalculation();
                        }

                        //If it's a Local Flight, don't go to M&B view
                        if ((controller.FlightSpec.SelectedLoadType != null && controller.FlightSpec.SelectedLoadType.TypeId == 1) || newItem != GuideItemTypes.MassAndBalance)
                        {                            
                            m_SelectedGuideItem = newItem;

                            // Horrible fix for if the viewmodel needs updating when its being activated.
                            if (!visitedItems[m_SelectedGuideItem])
                            {
                                visitedItems.Remove(m_SelectedGuideItem);
                                visitedItems.Add(this.m_SelectedGuideItem, true);
                                if (viewActivators.ContainsKey(m_SelectedGuideItem))
                                {
                                    viewActivators[m_SelectedGuideItem].Invoke();
                                }
                                guideItems[m_SelectedGuideItem].ValidationState = this.guideViewModels[m_SelectedGuideItem].GetValidationState();
                            }

                            // Every registered view model, including the one being left, is told
                            // about the new selection.
                            foreach (IGuideEnabledViewModel vm in this.guideViewModels.Values)
                            {
                                vm.SelectedGuideItemChanged(this.m_SelectedGuideItem);
                            }
                            RaisePropertyChanged(() => SelectedGuideItemIndex);

                            // These are called directly on the cached fields, so the next and
                            // previous commands must have been read, and therefore created, before
                            // any successful navigation.
                            prevGuideItemCommand.RaiseCanExecuteChanged();
                            nextGuideItemCommand.RaiseCanExecuteChanged();
                            
                            KeyboardEventListener.Instance.SetFocusedUiObject(m_module, this.guideViewModels[m_SelectedGuideItem]);
                            
                            // Starts a performance measurement labelled with the target item,
                            // keyed by the flight's Gufi.
                            PerformanceReportLogger.Start(controller.FlightSpec.Gufi, PerformanceActionType.Other, String.Format("Go to {0}View", m_SelectedGuideItem.ToString()));
                        }
                    }

                }
                else
                {
                    // A veto from the current view model marks that item Invalid, and the user
                    // stays on it.
                    guideItems[m_SelectedGuideItem].ValidationState = FlightPlanningViewBaseClasses.Validation.ValidationState.Invalid;
                }
            }
        }

        /// <summary>
        /// If moving from the Flight Data guidesheet to the Route guidesheet,
        /// check if a compulsary alternate is selected if Guideline Check requires one.
        /// </summary>
        /// <param name="selectedGuideItem"></param>
        /// <param name="newSelectedGuideItem"></param>
        private bool PerformCompulsaryAlternateCheck(GuideItemTypes selectedGuideItem, GuideItemTypes newSelectedGuideItem)
        {
            // Applies only when going from Flight Data straight to Route, the controller requires
            // a compulsory alternate, no ALT1 is set, and the warning has not yet been accepted.
            // Answering No resets the Flight Data icon to Default and blocks the move; answering
            // Yes sets the controller flag, so the dialog does not appear again while that flag
            // stays set.
            if (!controller.CompulsaryAltWarningDisplayed && m_SelectedGuideItem == GuideItemTypes.FlightData && newSelectedGuideItem == GuideItemTypes.Route && controller.UseCompulsaryAlternate && controller.FlightSpec.ALT1 == null)
            {
                if (MessageBox.Show("No destination alternate(s) airport selected in flight plan.\r\rWould you like to proceed?", "Alternate compulsary in flight planning", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) == MessageBoxResult.No)
                {
                    guideItems[m_SelectedGuideItem].ValidationState = FlightPlanningViewBaseClasses.Validation.ValidationState.Default;
                    return false;
                }
                else
                {
                    controller.CompulsaryAltWarningDisplayed = true;
                }
            }
            return true;
        }

        /// <summary>
        /// If leaving the Route guidesheet,
        /// check if alternate routes are selected if Guideline Check requires alternate route selection.
        /// </summary>
        /// <param name="selectedGuideItem"></param>
        /// <param name="newSelectedGuideItem"></param>
        private bool PerformCompulsaryAlternateRouteCheck(GuideItemTypes selectedGuideItem, GuideItemTypes newSelectedGuideItem)
        {
            // Applies when leaving Route to any item, the controller requires alternate routes,
            // and the warning has not yet been accepted. Each alternate that is set but has no
            // route, or only a direct route, is added to one message. For example, a missing ALT1
            // route and a direct DALT route give "No route selected for destination alternate
            // airport (ALTN1), takeoff alternate airport (T/O ALTN) - DCT will be used." followed
            // by the question.
            if (!controller.CompulsaryAltRouteWarningDisplayed && selectedGuideItem == GuideItemTypes.Route && controller.UseCompulsaryAlternateRoute)
            {
                // Becomes true once any alternate is listed; it both controls the ", " separators
                // and decides whether the dialog is shown at all.
                bool dctInUse = false;
                string msg = "No route selected for ";
                if (controller.FlightSpec.ALT1 != null)
                {
                    if (controller.FlightSpec.ALT1Route == null || controller.FlightSpec.ALT1Route.IsDirectRoute)
                    {
                        msg += "destination alternate airport (ALTN1)";
                        dctInUse = true;
                    }
                }

                if (controller.FlightSpec.ALT2 != null)
                {
                    if (controller.FlightSpec.ALT2Route == null || controller.FlightSpec.ALT2Route.IsDirectRoute)
                    {
                        if (dctInUse)
                        {
                            msg += ", ";
                        }
                        msg += "2nd destination alternate airport (ALTN2)";
                        dctInUse = true;
                    }
                }

                if (controller.FlightSpec.DALT != null)
                {
                    if (controller.FlightSpec.DALTRoute == null || controller.FlightSpec.DALTRoute.IsDirectRoute)
                    {
                        if (dctInUse)
                        {
                            msg += ", ";
                        }
                        msg += "takeoff alternate airport (T/O ALTN)";
                        dctInUse = true;
                    }
                }

                // If every set alternate has a non-direct route, or no alternates are set, no
                // dialog appears and the move is allowed.
                if (dctInUse)
                {
                    msg += " - DCT will be used.\r\rWould you like to proceed?";
                    if (MessageBox.Show(msg, "Alternate route compulsary in flight planning", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) == MessageBoxResult.No)
                    {
                        // No keeps the user on Route and resets its icon to Default; Yes sets the
                        // controller flag, so the dialog is skipped while that flag stays set.
                        guideItems[m_SelectedGuideItem].ValidationState = FlightPlanningViewBaseClasses.Validation.ValidationState.Default;
                        return false;
                    }
                    else
                    {
                        controller.CompulsaryAltRouteWarningDisplayed = true;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Builds a new collection on every read: adding to or removing from it does not affect the
        /// dictionary, but the GuideItem objects are shared, so changes to their properties show in
        /// the guide.
        /// </summary>
        public ObservableCollection<GuideItem> GuideItems
        {
            get
            {
                ObservableCollection<GuideItem> items = new ObservableCollection<GuideItem>();
                foreach (GuideItem item in this.guideItems.Values)
                {
                    items.Add(item);
                }

                return items;
            }
        }

        public void UnregisterViewModel(IGuideEnabledViewModel viewModel)
        {
            // Throws if the view model is not registered. Otherwise it removes the view model's
            // first matching key and that key's activator; the visited flag and force-check entry
            // for the key stay.
            if (!guideViewModels.ContainsValue(viewModel))
            {
                throw new NorveTiaException("Cannot remove viewmodel, view model not registered!");
            }

            GuideItemTypes key = guideViewModels.Where(kv => kv.Value == viewModel).First().Key;
            guideViewModels.Remove(key);
            viewActivators.Remove(key);
        }

        public void RegisterViewModel(IGuideEnabledViewModel viewModel, GuideItemTypes type, System.Action viewActivator = null)
        {
            // Only one view model per guide type; a second registration throws without changing
            // any state.
            if (this.guideViewModels.ContainsKey(type))
            {
                throw new NorveTiaException(String.Format("Already contains viewmodel for guide type: {0}", type));
            }

            this.guideViewModels.Add(type, viewModel);
            if (viewActivator != null)
            {
                this.viewActivators.Add(type, viewActivator);
            }
        }

        /**
         * Register a viewmodel always refresh state, even if not visited
         */
        public void RegisterViewModel(Func<IGuideEnabledViewModel> viewModel, GuideItemTypes type, bool forceRefresh = false, System.Action viewActivator = null)
        {
            RegisterViewModel(new GuideViewModelProxy(viewModel), type, viewActivator);
            forceChecks.Add(type);
        }

        #endregion Public methods

        #region Events

        /// <summary>
        /// Observer callback for the three subscribed controller events; it always returns true.
        /// After Dispose the null guideViewModels makes it return at once.
        /// </summary>
        public bool Update(SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.ISubject source, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IEvent raisedEvent, EventArgs args = null)
        {
            if (raisedEvent == null || this.guideViewModels == null)
                return true;

            // Check if we need to show/hide MassBalance Guide Item
            UpdateMassAndBalanceGuideItem();

            // If flight log changed, update all guide items
            if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent))
            {
                foreach (KeyValuePair<GuideItemTypes, IGuideEnabledViewModel> guideViewModel in this.guideViewModels)
                {
                    // if this item has been visited or is marked as a force
                    // update the validation state in response to the flight log changing
                    if (this.visitedItems[guideViewModel.Key] || this.forceChecks.Contains(guideViewModel.Key))
                    {
                        try
                        {
                            // Each view model is queried inside its own try, so one that throws is
                            // logged and skipped without stopping the others.
                            SelnoTix.FlightPlanningViewBaseClasses.Validation.ValidationState viewVS = guideViewModel.Value.GetValidationState();

                            // special Invalid/InProgress Case.
                            // if the view reports in progress, and the guideItem is Invalid.
                            // then the viewvs needs to back to invalid
                            // this is to stop guideitems getting refreshed while active and losing their invalid state
                            if (viewVS == FlightPlanningViewBaseClasses.Validation.ValidationState.InProgress && this.guideItems[guideViewModel.Key].ValidationState == FlightPlanningViewBaseClasses.Validation.ValidationState.Invalid)
                            {
                                this.guideItems[guideViewModel.Key].ValidationState = SelnoTix.FlightPlanningViewBaseClasses.Validation.ValidationState.Invalid;
                            }
                            else
                            {
                                this.guideItems[guideViewModel.Key].ValidationState = viewVS;
                            }
                        }
                        catch (Exception ex)
                        {
                            m_log.Warning("Error while trying to get validation state for viewmodel", ex);
                        }
                    }
                }
            }

            // A validation request and a spec change run the same revalidation; a log change has
            // already been handled by the loop above.
            if (raisedEvent.Equals(CFlightDataController.RequestGuideItemValidation))
            {
                ValidateAllVisitedGuideItems();
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                ValidateAllVisitedGuideItems();
            }

            return true;
        }

        /// <summary>
        /// Adjusts the Mass &amp; Balance item: with load type TypeId 1 it makes the item visible,
        /// and otherwise it sets the item's state to Skip. It never hides the item.
        /// </summary>
        private void UpdateMassAndBalanceGuideItem()
        {
            // Returns null when guideItems is missing or lacks the Mass & Balance entry, so the
            // method then does nothing.
            GuideItem m_massAndBalanceGuideItem = this.guideItems != null && this.guideItems.ContainsKey(GuideItemTypes.MassAndBalance) ? this.guideItems[GuideItemTypes.MassAndBalance] : null;

            // when doing unit testing this can be null
            if (m_massAndBalanceGuideItem == null)
            {
                return;
            }

            // Is this a local flight?
            if (this.controller.FlightSpec.SelectedLoadType != null && this.controller.FlightSpec.SelectedLoadType.TypeId == 1)
            {
                if (!m_massAndBalanceGuideItem.Visible)
                {
                    m_massAndBalanceGuideItem.Visible = true;
                }
            }
            else
            {
                m_massAndBalanceGuideItem.ValidationState = FlightPlanningViewBaseClasses.Validation.ValidationState.Skip;
            }
        }

        /// <summary>
        /// Refreshes the icon of every visited or force-checked registered item, using the same
        /// Invalid-versus-InProgress rule and the same per-item exception handling as the
        /// log-change loop in Update.
        /// </summary>
        private void ValidateAllVisitedGuideItems()
        {
            foreach (KeyValuePair<GuideItemTypes, IGuideEnabledViewModel> guideViewModel in this.guideViewModels)
            {
                if (this.visitedItems[guideViewModel.Key] || this.forceChecks.Contains(guideViewModel.Key))
                {
                    try
                    {
                        SelnoTix.FlightPlanningViewBaseClasses.Validation.ValidationState viewVS = guideViewModel.Value.GetValidationState();

                        // special Invalid/InProgress Case.
                        // if the view reports in progress, and the guideItem is Invalid.
                        // then the viewvs needs to back to invalid
                        // this is to stop guideitems getting refreshed while active and losing their invalid state
                        if (viewVS == FlightPlanningViewBaseClasses.Validation.ValidationState.InProgress && this.guideItems[guideViewModel.Key].ValidationState == FlightPlanningViewBaseClasses.Validation.ValidationState.Invalid)
                        {
                            this.guideItems[guideViewModel.Key].ValidationState = SelnoTix.FlightPlanningViewBaseClasses.Validation.ValidationState.Invalid;
                        }
                        else
                        {
                            this.guideItems[guideViewModel.Key].ValidationState = viewVS;
                        }
                    }
                    catch (Exception ex)
                    {
                        m_log.Warning("Error while trying to get validation state for viewmodel", ex);
                    }
                }
            }
        }

        /// <summary>
        /// Observer hook for reported exceptions; they are ignored here.
        /// </summary>
        public void OnExceptionoccurred(ASException ex)
        {
        }

        #endregion Events

        /// <summary>
        /// Plain cast from integer to GuideItemTypes with no range check.
        /// </summary>
        private GuideItemTypes ToGuideItemType(int i)
        {
            return (GuideItemTypes)i;
        }

        #region IDisposable Implementation

        /// <summary>
        /// Unsubscribes from the controller first, then drops every collection. The null
        /// guideViewModels makes any later Update return early; after this, navigation or
        /// registration would hit null references.
        /// </summary>
        public void Dispose()
        {
            controller.Unsubscribe(this);
            this.viewActivators = null;
            this.visitedItems = null;
            this.forceChecks = null;
            this.guideItems = null;
            this.guideViewModels = null;
        }

        #endregion IDisposable Implementation
    }
}
