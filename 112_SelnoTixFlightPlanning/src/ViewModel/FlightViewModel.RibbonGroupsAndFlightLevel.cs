/*
 * Builds the flight planning page's ribbon groups and chooses the initial selected optimised
 * flight level. Each Create…Group method wraps big or small buttons in an ARibbonGroup and binds
 * them to commands or view-model properties. Some of them also register Ctrl shortcuts with
 * KeyboardEventListener or keep the group in a field (m_ChartsDataGroup, m_FlightPlanDataGroup).
 * InitializeFlightLevel stops early when FlightLevelCanBeSet is false. Otherwise it refills
 * OptFlightLevels from the calculation result, tries the level sources in a fixed priority order
 * and passes the first usable level to SetSelectedOptFL. It marks
 * FlightDataController.HasInitialFlightLevelBeenSet only when a branch reports completion.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.ComponentModel;
using System.Reflection;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Threading;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Controller.DataController;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.FlightPlanning.Layout.Resources;
using SelnoTix.UIInfrastructure.Ribbon;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using Infrastructure.Utility;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using CommonServiceLocator;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanning;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {

        /// <summary>
        /// Static unit objects shared by every FlightViewModel instance: pounds for mass, nautical
        /// miles as the default length and kilometres as the alternative length.
        /// </summary>
        private static readonly IMassUnit s_DefaultMassUnit = new Pound();
        private static readonly ILengthUnit s_DefaultLengthUnit = new NauticalMile();
        private static readonly ILengthUnit s_AlternativeLengthUnit = new Kilometer();

        /// <summary>
        /// One static logger for the class, keyed on FlightViewModel; InitializeFlightLevel instead
        /// fetches loggers keyed on the runtime type via GetType().
        /// </summary>
        private static ASLog m_log = ASLogManager.Instance.GetLogger(typeof(FlightViewModel));


        /// <summary>
        /// The single recalculate button gets its command through the constructor, unlike most
        /// other buttons here, which pass null and set Command in the initializer.
        /// </summary>
        private ARibbonGroup CreateCalculationGroup()
        {
            ARibbonBigButtonItem recalcItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_Options_CalculationGroup_RecalcItem, m_FlightPlanningCommonCommands.RecalculateFlightCommand, "Recalculate-Flightlog.png");

            return new ARibbonGroup(RibbonStringResources.Ribbon_Options_CalculationGroup)
            {
                Items =
                {
                    recalcItem
                }
            };
        }

        /// <summary>
        /// The four layout buttons go into the group in the order load, save, delete, reset; each
        /// has a null constructor command replaced by its CommandOpenPopup… or
        /// CommandResetCurrentLayout property.
        /// </summary>
        private ARibbonGroup CreateViewGroup()
        {
            var loadLayoutItem = new ARibbonBigButtonItem(TextResourceStatic.RibbonButtonLoadLayout, null, "view_layout_open.png")
            {
                Command = CommandOpenPopupLoadLayout
            };

            var saveLayoutItem = new ARibbonBigButtonItem(TextResourceStatic.RibbonButtonSaveLayout, null, "view_layout_save.png")
            {
                Command = CommandOpenPopupSaveLayout
            };

            var deleteLayoutItem = new ARibbonBigButtonItem(TextResourceStatic.RibbonButtonDeleteLayout, null, "view_layout_delete.png")
            {
                Command = CommandOpenPopupDeleteLayout
            };

            var resetCurrentLayoutItem = new ARibbonBigButtonItem(TextResourceStatic.RibbonButtonResetCurrentLayout, null, "view_layout_reset.png")
            {
                Command = CommandResetCurrentLayout
            };

            var viewGroup = new ARibbonGroup(TextResourceStatic.RibbonOptionsGroupTitle)
            {
                Items =
                {
                    loadLayoutItem,
                    saveLayoutItem,
                    deleteLayoutItem,
                    resetCurrentLayoutItem
                }
            };

            return viewGroup;
        }

        private ARibbonGroup CreateChartsGroup()
        {
            // One big button carries the default chart package command; the three chart variants
            // hang beneath it as its children rather than as separate group items.
            ARibbonBigButtonItem allRSChartsItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewAllDefaultCharts, null, "Show-Charts.png", null, "CTRL + H")
            {
                Command = m_FlightPlanningCommonCommands.ViewDefaultRSChartPackageCommand
            };
            // Ctrl+H is registered with the very command object the button holds, so the shortcut
            // and the button run the same ViewDefaultRSChartPackageCommand. This call must come
            // after the initializer, or allRSChartsItem.Command would still be null; every call of
            // CreateChartsGroup registers the shortcut again.
            KeyboardEventListener.Instance.BeginListeningCtrlKey('H', allRSChartsItem.Command, this, Module, null);

            ARibbonSmallButtonItem windChartItem = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewDefaultWindTemperatureChart,
                Command = m_FlightPlanningCommonCommands.ViewDefaultWindTemperatureChartCommand
            };

            // Wind/temperature, significant weather and cross-section items are added to the big
            // button's Children in that order.
            allRSChartsItem.Children.Add(windChartItem);

            ARibbonSmallButtonItem significantWeatherChartItem = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewSignificantWXChart,
                Command = m_FlightPlanningCommonCommands.ViewSignificantWXChartCommand
            };

            allRSChartsItem.Children.Add(significantWeatherChartItem);

            ARibbonSmallButtonItem crossSectionChartItem = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewCrossSectionChart,
                Command = m_FlightPlanningCommonCommands.ViewCrossSectionChartCommand
            };

            allRSChartsItem.Children.Add(crossSectionChartItem);

            ARibbonGroup chartsGroup = new ARibbonGroup(RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup);
            chartsGroup.Items.Add(allRSChartsItem);

            // The group is kept in m_ChartsDataGroup so other members of the class can reach it
            // after the ribbon is built.
            m_ChartsDataGroup = chartsGroup;

            return chartsGroup;
        }

        private ARibbonGroup CreateNextLegGroup()
        {
            // The constructor receives command: null; the real command is CreateNextLegCommand,
            // set in the initializer.
            ARibbonBigButtonItem nextLegItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_NextLegGroup_NextLeg, command: null, image: "Next Leg.png")
            {
                Command = CreateNextLegCommand
            };

            ARibbonGroup nextLegGroup = new ARibbonGroup(RibbonStringResources.Ribbon_FlightPlanPage_NextLegGroup)
            {
                Items =
                {
                    nextLegItem
                }
            };

            return nextLegGroup;
        }

        private ARibbonGroup CreateRWAsGroup()
        {
            // Three big buttons for single-point, advanced and TLR runway analysis, each bound to
            // its own Create…Command property.
            ARibbonBigButtonItem rwaSinglePointItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_RWAGroup_SinglePoint, command: null, image: "RWA Analysis One-Click.png")
            {
                Command = CreateRWASinglePointCommand
            };
            ARibbonBigButtonItem rwaAdvancedItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_RWAGroup_Advanced, command: null, image: "RWA Analysis Advanced.png")
            {
                Command = CreateAdvancedRWACommand
            };
            ARibbonBigButtonItem rwaTLRItem = new ARibbonBigButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_RWAGroup_RWA, command: null, image: "RWA Analysis TL.png")
            {
                Command = CreateRWATLRCommand
            };

            ARibbonGroup rwaGroup = new ARibbonGroup(RibbonStringResources.Ribbon_FlightPlanPage_RWAGroup);

            rwaGroup.Items.Add(rwaSinglePointItem);
            rwaGroup.Items.Add(rwaAdvancedItem);
            rwaGroup.Items.Add(rwaTLRItem);

            // Building this group also calls DispatchViewModel.EnableRWA with this view model, so
            // creating the group has an effect beyond the returned object.
            DispatchViewModel.EnableRWA(this);

            return rwaGroup;
        }

        private ARibbonGroup CreateDraftFlightGroup()
        {
            // The draft group holds only the status menu button built by
            // CreateDFStatusRibbonButton.
            var draftFlightGroup = new ARibbonGroup(RibbonStringResources.Ribbon_FlightPlanPage_DraftGroup)
            {
                Items =
                {
                    CreateDFStatusRibbonButton()
                }
            };

            return draftFlightGroup;
        }

        private ARibbonGroup CreateFlightPlanDataGroup()
        {
            // The field is assigned before any item is added, so it always points to the group
            // this call returns, including the conditional PDP item.
            m_FlightPlanDataGroup = new ARibbonGroup(RibbonStringResources.Ribbon_FlightPlanPage_DataGroup);

            // The ETOPS button and the adequate-airports item are always added, in that order.
            ARibbonBigButtonItem etopsButton = CreateEtopsRibbonItem();
            m_FlightPlanDataGroup.Items.Add(etopsButton);

            var isolatedAerodromePNRItem = DispatchViewModel.CreateAdequateAirportsItem();
            m_FlightPlanDataGroup.Items.Add(isolatedAerodromePNRItem);

            // The PDP toggle, and with it the Ctrl+P shortcut, exists only when the current user's
            // configuration enables IsolatedAerodromePNRVisibleBool.
            if (ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User)
                                      .Features.IsolatedAerodromePNRVisibleBool)
            {
                ARibbonBigToggleButtonItem pdpPlanningButton = CreatePDPPlanningRibbonItem();
                m_FlightPlanDataGroup.Items.Add(pdpPlanningButton);
            }

            return m_FlightPlanDataGroup;
        }

        private ARibbonBigToggleButtonItem CreatePDPPlanningRibbonItem()
        {
            // TwoWay binding to Flight.IsPDPPlanningFlight on this view model; the PropertyChanged
            // trigger writes a toggle back at once rather than on focus loss.
            Binding pdpPlanningIsChecked = new Binding("Flight.IsPDPPlanningFlight") { Mode = BindingMode.TwoWay, UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged, Source = this };

            // isChecked is null, so the toggle state comes only from the binding.
            ARibbonBigToggleButtonItem item = new ARibbonBigToggleButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_DataGroup_PDPItem,
                          command: LaunchPDPPlanningCommand, image: "PDP.png", isChecked: null, isCheckedBinding: pdpPlanningIsChecked, keyboardToolTip: "CTRL + P");

            // Ctrl+P goes to CtrlPPressed with Module passed twice; registration happens only when
            // this item is created, so it follows the feature flag above.
            KeyboardEventListener.Instance.BeginListening('P', true, CtrlPPressed, Module, Module, null);

            return item;
        }

        private ARibbonBigButtonItem CreateEtopsRibbonItem()
        {
            // OneWay binding whose source is FlightDataController.FlightSpec, not this view model,
            // so the button follows the aircraft's ETOPS certification without writing back.
            Binding binding = new Binding("Aircraft.IsETOPSCertified") { Mode = BindingMode.OneWay, Source = FlightDataController.FlightSpec };
            ARibbonBigButtonItem item = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_DataGroup_EropsEtopsItem,
                command: LaunchEropsEtopsAltsCommand,
                image: "EROPS-alts.png",
                bindings: binding,
                keyboardToolTip: "CTRL + E");

            // Registers Ctrl+E against CtrlEPressed.
            KeyboardEventListener.Instance.BeginListening('E', true, CtrlEPressed, Module, Module, null);

            return item;
        }

        /// <summary>
        /// The shortcut first flips Flight.IsExOPSFlight and launches the alternates command only
        /// when the flag is now set. Example: false becomes true and the command runs; true becomes
        /// false and nothing else happens.
        /// </summary>
        private void CtrlEPressed(object sender, KeyDownEventArgs e)
        {
            Flight.IsExOPSFlight = !Flight.IsExOPSFlight;
            if (Flight.IsExOPSFlight == true)
            {
                LaunchEropsEtopsAltsCommand.Execute(null);
            }
        }

        /// <summary>
        /// The event text travels in sender, not in EventArgs. A non-string sender becomes null
        /// through the as cast, and only the exact text "SetTitleChangedEvent" leads to SetTitle.
        /// </summary>
        private void m_SetTitleChanged(object sender, EventArgs e)
        {
            if (sender != null)
            {
                string changedValue = sender as string;

                if (!string.IsNullOrEmpty(changedValue))
                {
                    if (changedValue == "SetTitleChangedEvent")
                    {
                        SetTitle();
                    }
                }
            }
        }

        /// <summary>
        /// Ctrl+P only executes the PDP command with a null parameter. It does not toggle
        /// IsPDPPlanningFlight itself, unlike the Ctrl+E handler.
        /// </summary>
        private void CtrlPPressed(object sender, KeyDownEventArgs e)
        {
            LaunchPDPPlanningCommand.Execute(null);
        }

        /// <summary>
        /// Create a new Draft Flight Log Status button.
        /// </summary>
        private ASRibbonMenuButton CreateDFStatusRibbonButton()
        {
            var item = new ASRibbonMenuButton(RibbonStringResources.Ribbon_FlightPlanPage_DraftGroup_StatusItem);
            // The menu's large image is bound to StatusMenuButtonImage on this view model, so the
            // picture changes whenever that property raises PropertyChanged.
            Binding transientBind = new Binding("StatusMenuButtonImage")
            {
                UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged,
                Mode = BindingMode.TwoWay,
                Source = this
            };
            item.LargeImageBinding = transientBind;

            // Radio collection of three choices, Ready, Waiting and NotReady in that order, each
            // tied to a boolean property named by string and to its DraftFlightStatus value.
            var grpStatus = new ARibbonRadioButtonCollectionItem();

            grpStatus.RadioButtonsCollection.Add(
                CreateDFStatusRibbonChoiceItem("IsStatusReadySelected",
                                                "Draft Status Ready 16x16.png",
                                                DraftFlightStatus.Ready));

            grpStatus.RadioButtonsCollection.Add(
                CreateDFStatusRibbonChoiceItem("IsStatusWaitingSelected",
                                               "Draft Status Waiting 16x16.png",
                                               DraftFlightStatus.Waiting));

            grpStatus.RadioButtonsCollection.Add(
                CreateDFStatusRibbonChoiceItem("IsStatusNotReadySelected",
                                               "Draft Status Not Ready 16x16.png",
                                               DraftFlightStatus.NotReady));

            // The menu's children are the radio group first, then the status note item.
            item.Children.Add(grpStatus);
            item.Children.Add(CreateDFStatusNoteItem());
            return item;
        }

        private void InitializeFlightLevel()
        {
            ASLogManager.Instance.DebugTrace("CodeSmell: ViewModel Manually creating UI thread?", "END TRACE");

            // When no level may be set, the method leaves OptFlightLevels, the selection and the
            // completion flag untouched.
            if (!FlightLevelCanBeSet())
            {
                return;
            }

            // Only branches that actually selected a level set this to true; it decides at the end
            // whether HasInitialFlightLevelBeenSet is marked.
            bool flightLevelInitializationIsComplete = false;

            // Any null link in the chain skips the refill, so the previous OptFlightLevels and
            // FLSelectorIsEnabled values stay in place.
            if (FlightDataController?.FlightLog?.FlightLevelOptimizationData?.MainData?.AllItems != null)
            {
                var orderedFlightLevels = GetOrderedFlightLevels();

                // A new collection replaces the old one rather than clearing it, so bindings see a
                // property change with the ordered levels.
                OptFlightLevels = new ObservableCollection<OptFlightlevel>(orderedFlightLevels);
                FLSelectorIsEnabled = true;
            }

            // The sources are tried in a fixed priority and the first predicate that returns true
            // wins: already filed data, company route limits, forced optimal, selected route, user
            // change, then default. If none matches, nothing is selected.
            if (FlightLevelShouldBeSetBy_AlreadyFiledData())
            {
                // CBFlightlevel is copied from the controller before the lookup, whichever
                // sub-branch follows.
                CBFlightlevel = FlightDataController.Flightlevel;
                OptFlightlevel cbOptFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData?.MainData?.GetSpecificFlightLevelIfValid(FlightDataController
                    .Flightlevel);

                // Three outcomes are possible. With no calculated entry, a bare OptFlightlevel
                // built from the filed number is selected. With an entry that IsValidFlightLevel
                // accepts, a message is sent and that entry is selected. With an entry whose check
                // gives false or null, nothing is selected. None of them sets the completion flag.
                if (cbOptFlightLevel == null)
                {
                    var logger = ASLogManager.Instance.GetLogger(GetType());
                    // With the null-conditional chain, flightLevels falls back to an empty array
                    // when no calculated levels exist. The warning text reports the same
                    // FlightDataController.Flightlevel that the lookup above used.
                    int[] flightLevels =
                        FlightDataController?.FlightLog?.FlightLevelOptimizationData?.MainData?.AllItems
                                             ?.Select(x => x.Value.FlightLevel).ToArray() ?? new int[0];
                    logger.Warning($"Opening flight Gufi: {FlightDataController.FlightSpec.Gufi} " +
                                    $"from CrewBriefing filed Flight Level: {FlightDataController.Flightlevel} was not does not " +
                                    $"exist in PPS.EXE calculation result");
                    // Example: if the calculated levels are 330 and 350, the second warning lists
                    // "330, 350"; with no calculation data it lists nothing.
                    logger.Warning($"Opening flight Gufi: {FlightDataController.FlightSpec.Gufi} from CrewBriefing PPS.EXE calculation " +
                                   $"result yielded the following valid flight levels: {string.Join(", ", flightLevels)}");

                    // The fallback level is recorded under the CrewBriefingData source, like a
                    // level found in the calculation.
                    cbOptFlightLevel = new OptFlightlevel(FlightDataController.Flightlevel);
                    SetSelectedOptFL(cbOptFlightLevel, EFlightLevelSource.CrewBriefingData);
                }
                else if (FlightDataController.FlightSpec.IsValidFlightLevel(cbOptFlightLevel.FlightLevel) == true)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                        string.Format(FlightPlanning.Strings.FlightgViewModel_SelectedOptFLSetByAlreadyFiledData,
                            cbOptFlightLevel.FlightLevel),
                        FlightDataController?.FlightSpec?.UniqueId);

                    SetSelectedOptFL(cbOptFlightLevel, EFlightLevelSource.CrewBriefingData);
                }
            }
            else if (FlightLevelShouldBeSetBy_OptimalRestrictedByCompanyRouteRestrictions())
            {
                // The lowest-cost search receives the selected route's minimum and maximum flight
                // levels as its bounds.
                OptFlightlevel companyRouteFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData?.MainData
                                 ?.GetValidLowestCostEntry(FlightDataController.SelectedRoute.MinimumFlightLevel, FlightDataController.SelectedRoute.MaximumFlightLevel);
                // Comparing with == true treats a null validity result the same as false.
                if (companyRouteFlightLevel != null && FlightDataController.FlightSpec.IsValidFlightLevel(
                        companyRouteFlightLevel.FlightLevel) == true)
                {
                    // The message's range values come from FlightSpec.FlightRoute, while the
                    // search bounds came from SelectedRoute.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                        string.Format(FlightPlanning.Strings.FlightgViewModel_SelectedOptFLSetByOptimalWithinCompanyRouteRestrictions,
                            companyRouteFlightLevel.FlightLevel,FlightDataController.FlightSpec.FlightRoute.MinimumFlightLevel,FlightDataController.FlightSpec.FlightRoute.MaximumFlightLevel),
                                                                FlightDataController?.FlightSpec?.UniqueId);
                    SetSelectedOptFL(companyRouteFlightLevel, EFlightLevelSource.OptimalWithinCompanyRouteRestrictions);
                    flightLevelInitializationIsComplete = true;
                }
                else
                {
                    // On failure the user is only informed; no level is selected and the
                    // completion flag stays false.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                                                              string.Format(FlightPlanning.Strings.FlightgViewModel_NoOptimalFlightLevelCouldBeFoundWithinCompanyRouteRestrictions,FlightDataController.FlightSpec.FlightRoute.MinimumFlightLevel,FlightDataController.FlightSpec.FlightRoute.MaximumFlightLevel),
                                                              FlightDataController?.FlightSpec?.UniqueId);
                }
            }
            else if (FlightLevelShouldBeSetBy_ForcedOptimal())
            {
                // Forced optimal uses the unrestricted lowest-cost entry. If it is missing or
                // invalid, the branch ends silently with nothing selected and no message.
                OptFlightlevel lowestCostFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData?.MainData
                                 ?.GetValidLowestCostEntry();
                if (lowestCostFlightLevel != null && FlightDataController.FlightSpec.IsValidFlightLevel(
                        lowestCostFlightLevel.FlightLevel) == true)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                        string.Format(
                            FlightPlanning.Strings
                                          .FlightgViewModel_SelectedOptFLSetByOptimal,
                            lowestCostFlightLevel.FlightLevel),FlightDataController?.FlightSpec?.UniqueId);
                    SetSelectedOptFL(lowestCostFlightLevel, EFlightLevelSource.Optimal);
                    flightLevelInitializationIsComplete = true;
                }
            }
            else if (FlightLevelShouldBeSetBy_RouteSelected())
            {
                // Exact lookup of the selected route's level; no separate IsValidFlightLevel check
                // follows here.
                OptFlightlevel routeSelectedFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData
                                                             ?.MainData?.GetSpecificFlightLevelIfValid(SelectedRoute.FlightLevel);
                if (routeSelectedFlightLevel != null)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                        string.Format(
                            FlightPlanning.Strings
                                          .FlightgViewModel_SelectedOptFLSetByRouteSelection,
                            routeSelectedFlightLevel.FlightLevel),FlightDataController?.FlightSpec?.UniqueId);
                    SetSelectedOptFL(routeSelectedFlightLevel, EFlightLevelSource.SelectedRoute);
                    flightLevelInitializationIsComplete = true;
                }
                else
                {
                    // When the route's level is not in the result, a level built from
                    // FlightDataController.Flightlevel is selected under the SelectedRoute source,
                    // and initialization still counts as complete.
                    var logger = ASLogManager.Instance.GetLogger(GetType());
                    logger.Warning($"Selected route flight level: {SelectedRoute.FlightLevel} " +
                                    $"does not exist in PPS.EXE calculation result");
                    routeSelectedFlightLevel =
                        new OptFlightlevel(FlightDataController.Flightlevel);
                    SetSelectedOptFL(routeSelectedFlightLevel, EFlightLevelSource.SelectedRoute);
                    flightLevelInitializationIsComplete = true;
                }
            }
            else if (FlightLevelShouldBeSetBy_UserChange())
            {
                // User-changed levels follow the same pattern, keyed on the controller's current
                // Flightlevel.
                OptFlightlevel userChangedFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData
                                                             ?.MainData?.GetSpecificFlightLevelIfValid(FlightDataController.Flightlevel);
                if (userChangedFlightLevel != null)
                {
                    SetSelectedOptFL(userChangedFlightLevel, EFlightLevelSource.UserChanged);
                    flightLevelInitializationIsComplete = true;
                }
                else
                {
                    var logger = ASLogManager.Instance.GetLogger(GetType());
                    logger.Warning($"User defined flight level: {FlightDataController.Flightlevel} " +
                                    $"does not exist in PPS.EXE calculation result");
                    // Both outcomes of this branch complete initialization, so a user level
                    // missing from the calculation is still accepted.
                    userChangedFlightLevel =
                        new OptFlightlevel(FlightDataController.Flightlevel);
                    // A fallback level chosen by the user is recorded with the UserChanged
                    // source.
                    SetSelectedOptFL(userChangedFlightLevel, EFlightLevelSource.UserChanged);
                    flightLevelInitializationIsComplete = true;
                }
            }
            else if (FlightLevelShouldBeSetBy_Default())
            {
                // The default branch runs the same lookup and validity check as forced optimal and
                // differs only in the message it sends.
                OptFlightlevel defaultFlightLevel = FlightDataController?.FlightLog?.FlightLevelOptimizationData
                                ?.MainData?.GetValidLowestCostEntry();
                if (defaultFlightLevel != null && FlightDataController.FlightSpec.IsValidFlightLevel(
                        defaultFlightLevel.FlightLevel) == true)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.High,
                        string.Format(
                            FlightPlanning.Strings
                                          .FlightgViewModel_SelectedOptFLSetByDefaulting,
                            defaultFlightLevel.FlightLevel),FlightDataController?.FlightSpec?.UniqueId);
                    // Recorded as Optimal, so later code cannot tell a defaulted level from a
                    // forced optimal one by its source.
                    SetSelectedOptFL(defaultFlightLevel, EFlightLevelSource.Optimal);
                    flightLevelInitializationIsComplete = true;
                }
            }

            // The controller flag is only ever set to true here, never reset to false, so a later
            // call that selects nothing keeps an earlier true value.
            if (flightLevelInitializationIsComplete)
            {
                FlightDataController.HasInitialFlightLevelBeenSet = true;
            }
        }
    }
}
