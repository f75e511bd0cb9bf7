/*
 * Builds a follow-on flight specification from a finished flight log and assembles this view
 * model's ribbon. CreateNextLegFlight takes the log's parent specification and creates a fresh
 * specification with a new id. It then runs a fixed chain of Initialize helpers that copy
 * airports, aircraft state, departure time, fuel policy, load and crew onto the new specification.
 * InitializeAircraft must run before the cargo, pax and crew helpers, because those write into the
 * compartments of the new AircraftState. RaiseEditFlightEvent passes a specification to the module
 * as an "EditFlight" application event. InitializeRibbon combines the main page group with the
 * route, border-intersection and dispatch groups and publishes them through RibbonItems.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.Flight;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Data;
using System.Diagnostics.CodeAnalysis;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.Utility.ASGeometry.Coordinates;
using ASConfiguration;
using ConfigurationUtilities;
using System.Collections.Immutable;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel
        : ASMainViewModelBase, IDataErrorInfo, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver,
        IGuideEnabledViewModel
    {
        #region commands

        /// <summary>
        /// Throws a plain Exception when the log's Parrent is not an EFlightSpecification. The step
        /// order matters: InitializeAircraft replaces AircraftState before the cargo, pax and crew
        /// helpers index into its compartments. InitializeSTD also sets DepartureTime before the
        /// local time is derived at the end. The result is flagged IsCreatedAsNextLegFlight with
        /// use case LegFlight.
        /// </summary>
        private EFlightSpecification CreateNextLegFlight(EFlightLog flightLog)
            {
                if (!(flightLog.Parrent is EFlightSpecification flightSpec))
                {
                    throw new Exception("Error creating Next Leg Flight - source Flightspecification is missing");
                }
                // The new leg keeps the previous leg's User but gets a new Guid, so it is a
                // separate specification and not a copy sharing the old id.
                var nextLegFlightSpec = new EFlightSpecification(flightSpec.User, Guid.NewGuid());

                //Initialize airports
                InitializeAirports(flightSpec, nextLegFlightSpec);

                //Initialize aircraft
                InitializeAircraft(flightSpec, nextLegFlightSpec);

                // The flight level is not copied from the previous leg; only this flag is set on
                // the new one. FMS upload and ATC type of flight are carried over unchanged.
                nextLegFlightSpec.ShouldInitializeFlightlevel = true;
                nextLegFlightSpec.ShouldUploadFMS = flightSpec.ShouldUploadFMS;
                nextLegFlightSpec.ATCTypeOfFlight = flightSpec.ATCTypeOfFlight;

                //Initialize departure time
                InitializeSTD(flightLog, nextLegFlightSpec);

                //Initialize Fuel and fuelpolicy
                InitializeFuelAndFuelPolicy(flightLog, nextLegFlightSpec);

                // Initilize SIDSTAR filing choices

                nextLegFlightSpec.IncludeSIDSTARInATCRoute = flightSpec.IncludeSIDSTARInATCRoute;
                // The SID-only and STAR-only filing choices are copied separately from the
                // combined SID/STAR choice, so all three keep the previous leg's values.
                nextLegFlightSpec.IncludeSIDInATCRoute = flightSpec.IncludeSIDInATCRoute;
                nextLegFlightSpec.IncludeSTARInATCRoute = flightSpec.IncludeSTARInATCRoute;

                //Initialize Cargo and Luggage
                InitializeCargoLuggage(flightSpec, nextLegFlightSpec);

                //Initialize Pax
                InitializePAX(flightSpec, nextLegFlightSpec);

                //Initialize Crew
                InitializeCrew(flightSpec, nextLegFlightSpec);

                // AutoManual is copied as it stands.
                nextLegFlightSpec.AutoManual = flightSpec.AutoManual;
                nextLegFlightSpec.IsCreatedAsNextLegFlight = true;

                // The local departure time is computed only when the user's configuration has
                // LocalTimeOnBool enabled and the new departure airport has a position. Otherwise
                // DepartureLocalTime is left at whatever the new specification holds.
                if (ConfigurationHelper.GetConfiguration(flightSpec.User).Features.LocalTimeOnBool)
                {
                    if (nextLegFlightSpec.DepartureAirport != null && nextLegFlightSpec.DepartureAirport.Position != null)
                    {
                        var pos = nextLegFlightSpec.DepartureAirport.Position;
                        // Uses the DepartureTime written by InitializeSTD. If that helper returned
                        // early, this is the new specification's unchanged departure time.
                        var localTime = new ASLocalTimeAdapter().GetLocalTime(pos.Latitude, pos.Longitude, nextLegFlightSpec.DepartureTime);
                        nextLegFlightSpec.DepartureLocalTime = localTime;
                    }
                }

                nextLegFlightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.LegFlight;
                return nextLegFlightSpec;
            }


        /// <summary>
        /// Chooses the fuel for the new leg. An explicit, non-zero NextLegFuel on the previous
        /// specification wins. Otherwise it uses the total fuel weight of the tanks in the log's
        /// on-block aircraft state. Example: NextLegFuel of 6,000 kg gives 6,000 kg whatever the
        /// tanks hold; NextLegFuel of zero with 4,500 kg in the on-block tanks gives 4,500 kg.
        /// </summary>
        private void InitializeFuelAndFuelPolicy(EFlightLog flightLog, EFlightSpecification nextLegFlightSpec)
        {
            m_log.Debug("InitializeFuelAndFuelPolicy");
            // A missing log or parent leaves the new specification's fuel policy untouched, and so
            // does a parent of another type on the next line.
            if (flightLog == null || flightLog.Parrent == null) return;
            if (!(flightLog.Parrent is EFlightSpecification flightSpec)) return;
            ASMass nextLegFuel = ASMass.Create();
            if (flightSpec.NextLegFuel == null || flightSpec.NextLegFuel.IsZero())
            {
                if (flightLog != null)
                {
                    nextLegFuel = flightLog.AircraftOnBlockState.Structure.FuelTankList.TotalFuelWeight();
                }
            }
            else
            {
                nextLegFuel = flightSpec.NextLegFuel;
            }

            // There shouldn't be 0 fuel on leg flight..
            if (nextLegFuel == null || nextLegFuel.IsZero()) return;

            FuelLoadPolicyType fuelPolicyType = FuelLoadPolicyType.ManuallySpecifiedPolicy;

            ASMass companyFuel = flightSpec.CompanyFuel;
            // Always builds a manually specified policy from the chosen fuel and the previous
            // leg's company fuel, with the NextLegFuel settings. The trailing arguments are passed
            // as null, 0 and an empty string.
            EFuelPolicy fuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(fuelPolicyType, nextLegFuel, companyFuel, NextLegFuelPolicySettings.NextLegFuel ,null, 0, "", null);
            m_log.DebugFormat("NextLeg FuelPolicy set to ManuallySpecifiedPolicy and fuel: {0}", nextLegFuel.ToString());

            //set final FuelPolicy, with fuel and companyFuel from Previous leg flight
            nextLegFlightSpec.FuelPolicy = fuelPolicy;
            // AllowUnderFuel is only switched on for legs that received a policy here.
            nextLegFlightSpec.AllowUnderFuel = true;

            // transfer standard holding type
            if (flightSpec.HoldingFuelSpecification != null && nextLegFlightSpec.HoldingFuelSpecification != null)
            {
                // The holding type is copied only when both specifications have a holding fuel
                // specification. The new leg keeps its own specification object, and only its type
                // changes.
                nextLegFlightSpec.HoldingFuelSpecification.HoldingFuelType =
                    flightSpec.HoldingFuelSpecification.HoldingFuelType;
            }
            m_log.DebugFormat("Fuel and FuelPolicy set");
        }

        /// <summary>
        /// The previous destination becomes the new departure airport. The ZZZZ designator flag
        /// moves from the destination role to the departure role. The new leg's destination airport
        /// is not set here.
        /// </summary>
        private void InitializeAirports(EFlightSpecification flightSpec, EFlightSpecification nextLegFlightSpec)
        {
            m_log.Debug("InitializeAirports");
            // Set DepAirport
            nextLegFlightSpec.DepartureAirport = flightSpec.DestinationAirport;
            nextLegFlightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator =
                flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator;
            // Set Calculation Options
            var destinationRunway = flightSpec == null || flightSpec.DestinationRunway == null
                ? string.Empty
                : flightSpec.DestinationRunway.Identifier;
            // SID/STAR calculation options are derived from the previous specification and its
            // destination runway identifier. The identifier is an empty string when no runway is
            // set, and the third argument is always empty.
            nextLegFlightSpec.SIDSTARCalculationOptions =
                SIDSTARExtentionMethods.GetSidStarCalculationSpecification(flightSpec, destinationRunway, "");

            m_log.DebugFormat("Departure airport and SIDSTARCalculationOptions set");
        }

        /// <summary>
        /// Creates a new aircraft state from the previous leg's Aircraft. A missing aircraft raises
        /// a critical ASFlightException, which stops CreateNextLegFlight before any load is copied.
        /// </summary>
        private void InitializeAircraft(EFlightSpecification flightSpec, EFlightSpecification nextLegFlightSpec)
        {
            m_log.Debug("InitializeAircraft");
            if (flightSpec.Aircraft != null)
            {
                // The casts here and in the CurrentConfiguration copy below expect both states to
                // be EAircraftState.
                nextLegFlightSpec.AircraftState = flightSpec.Aircraft.CreateStateObject() as EAircraftState;
            }
            else
            {
                throw new ASFlightException("Error initializing aircraft", SeverityLevel.Critical);
            }

            // Copy the CurrentConfiguration as well
            (nextLegFlightSpec.AircraftState as EAircraftState).CurrentConfiguration =
                (flightSpec.AircraftState as EAircraftState).CurrentConfiguration;

            m_log.DebugFormat("Aircraft, State and CurrentConfiguration set");
        }

        /// <summary>
        /// Departure time is the previous departure plus the log's trip DestinationTime plus the
        /// user's ground time. The method returns without changing DepartureTime when the log, its
        /// parent or its FlightDuration is null.
        /// </summary>
        private void InitializeSTD(EFlightLog flightLog, EFlightSpecification nextLegFlightSpec)
        {
            m_log.Debug("InitializeSTD");
            if (flightLog == null || flightLog.Parrent == null || flightLog.FlightDuration == null)
            {
                return;
            }

            // Ground time comes from the settings of the view model's own user, not from the
            // flight specification's user.
            int groundTimeInMinutes = EApplication.GenericInstance.UserInstance(this.user).UserSettings.GroundTimeMinutes;

            var durationOfPrevLeg = flightLog.TripPackage.TimePackage.DestinationTime.AsTimeSpan();
            // Example: departure 08:00, DestinationTime 2 h 15 min and ground time 45 minutes give
            // 08:00 + 2:15 + 0:45 = 11:00.
            nextLegFlightSpec.DepartureTime =
                flightLog.Parrent.DepartureTime.Add(durationOfPrevLeg).AddMinutes(groundTimeInMinutes);
            m_log.DebugFormat("DepartureTime set");
        }

        /// <summary>
        /// If the previous leg carried maximum cargo, only that flag is set and the method returns.
        /// Compartment weights and AllowCargoOffLoad are then not copied.
        /// </summary>
        private void InitializeCargoLuggage(EFlightSpecification flightSpec, EFlightSpecification nextLegFlightSpec)
        {
            if (flightSpec.ShouldCarryMaxCargo)
            {
                nextLegFlightSpec.ShouldCarryMaxCargo = flightSpec.ShouldCarryMaxCargo;
                return;
            }
            else
            {
                // Weights are copied only when both compartment lists are ECargoCompartmentList.
                if (flightSpec.AircraftState.Structure.CargoCompartmentList is ECargoCompartmentList
                    flightSpecCargoCompartmentList)
                {
                    if (nextLegFlightSpec.AircraftState.Structure.CargoCompartmentList is ECargoCompartmentList
                        nextFlightCargoCompartmentList)
                    {
                        // Compartments are paired by index, so the new list needs at least as many
                        // items as the previous one. With both states coming from the same
                        // aircraft, the layouts match.
                        for (int i = 0; i < flightSpecCargoCompartmentList.StructuralItems.Count; i++)
                        {
                            nextFlightCargoCompartmentList.StructuralItems[i].CargoWeight =
                                flightSpecCargoCompartmentList.StructuralItems[i].CargoWeight;
                            nextFlightCargoCompartmentList.StructuralItems[i].LuggageWeight =
                                flightSpecCargoCompartmentList.StructuralItems[i].LuggageWeight;
                        }
                    }
                }
            }

            nextLegFlightSpec.AllowCargoOffLoad = flightSpec.AllowCargoOffLoad;
        }

        /// <summary>
        /// Copies the passenger load per compartment by index, together with the
        /// StandardLuggageEnabled flag. This happens only when both lists are EPaxCompartmentList.
        /// </summary>
        private void InitializePAX(EFlightSpecification flightSpec, EFlightSpecification nextLegFlightSpec)
        {
            if (flightSpec.AircraftState.Structure.PaxCompartmentList is EPaxCompartmentList flightSpecPaxCompartmentList)
            {
                if (nextLegFlightSpec.AircraftState.Structure.PaxCompartmentList is EPaxCompartmentList
                    nextFlightPaxCompartmentList)
                {
                    nextFlightPaxCompartmentList.StandardLuggageEnabled =
                        flightSpecPaxCompartmentList.StandardLuggageEnabled;
                    for (int i = 0; i < flightSpecPaxCompartmentList.StructuralItems.Count; i++)
                    {
                        // CreateCopy receives both the source and the target compartment item and
                        // returns the load assigned to the new leg.
                        nextFlightPaxCompartmentList.StructuralItems[i].PaxLoad = EPaxLoad.CreateCopy(
                            flightSpecPaxCompartmentList.StructuralItems[i], nextFlightPaxCompartmentList.StructuralItems[i]);
                        // Builds a new ASMass from the value and unit of the previous custom
                        // weight instead of assigning the previous leg's object.
                        nextFlightPaxCompartmentList.StructuralItems[i].CustomWeight = ASMass.Create(
                            flightSpecPaxCompartmentList.StructuralItems[i].CustomWeight.In(flightSpecPaxCompartmentList
                                .StructuralItems[i].CustomWeight.Unit), flightSpecPaxCompartmentList.StructuralItems[i]
                                .CustomWeight.Unit as IMassUnit);
                    }
                }
            }

            // transfer AllowPaxOffload state
            nextLegFlightSpec.AllowPaxOffLoad = flightSpec.AllowPaxOffLoad;

            // Recomputes standard luggage on the new leg after the copy. This also runs when the
            // typed copy above was skipped, as long as the flag is set on the new list.
            if (nextLegFlightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled)
            {
                nextLegFlightSpec.AircraftState.Structure.PaxCompartmentList.UpdateStandardLuggage();
            }
        }

        /// <summary>
        /// For each compartment index, adds every crew role and member of the previous leg to the
        /// matching compartment of the new leg. Crew already held by the new state is not cleared
        /// first.
        /// </summary>
        private void InitializeCrew(EFlightSpecification flightSpec, EFlightSpecification nextLegFlightSpec)
        {
            if (flightSpec.AircraftState.Structure.CrewCompartmentList is ECrewCompartmentList
                flightSpecCrewCompartmentList)
            {
                if (nextLegFlightSpec.AircraftState.Structure.CrewCompartmentList is ECrewCompartmentList
                    nextFlightCrewCompartmentList)
                {
                    for (int i = 0; i < flightSpecCrewCompartmentList.StructuralItems.Count; i++)
                    {
                        foreach (IECrew crew in flightSpecCrewCompartmentList.StructuralItems[i].Crew)
                        {
                            // AddCrew is called once per crew entry, so a compartment with three
                            // crew makes three calls.
                            nextFlightCrewCompartmentList.StructuralItems[i].AddCrew(crew.CrewRole, crew.CrewMember);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shows a wait cursor while the event is raised, and a null specification does nothing.
        /// </summary>
        private void RaiseEditFlightEvent(EFlightSpecification flightSpec)
        {
            using (new WindowWaitCursor())
            {
                if (flightSpec == null) return;
                try
                {   //fire applicationevent
                    // Any exception raised while publishing "EditFlight" is caught below, logged
                    // as critical and shown as a warning box with the next-leg error strings. The
                    // caller therefore never sees it.
                    Module.RaiseApplicationEvent(new Infrastructure.BaseClasses.ApplicationEvent
                    {
                        Data = flightSpec,
                        EventIdentifier = "EditFlight"

                    });
                }
                catch (Exception ex)
                {
                    m_log.CriticalError(Strings.Error_creating_next_leg_caption, ex);
                    MessageBox.Show(Strings.Error_creating_next_leg_text, Strings.Error_creating_next_leg_caption,
                        MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
        }
        #endregion
        #region methods

        #region ribbon methods
        /// <summary>
        /// The setter raises PropertyChanged on every assignment, even for the same collection.
        /// InitializeRibbon assigns the complete collection once, after all groups are added.
        /// </summary>
        public ObservableCollection<ASRibbonContextPageGroup> RibbonItems
        {
            get { return _ribbonItems; }
            set
            {
                _ribbonItems = value;
                this.RaisePropertyChanged(() => RibbonItems);
            }
        }

        /// <summary>
        /// Groups appear in the order they are added: main, route, border intersection, dispatch.
        /// The main group is built before the route group, which receives the m_FlightPlanDataGroup
        /// and m_ChartsDataGroup fields.
        /// </summary>
        private void InitializeRibbon()
        {
            var pageGroups =
                new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();

            //Main group
            m_mainGroup = this.CreateMainPageGroup();
            pageGroups.Add(m_mainGroup);

            //Route group
            m_RouteRibbonGroup = this.RouteViewModel.CreateRibbon(m_FlightPlanDataGroup, m_ChartsDataGroup);
            pageGroups.Add(m_RouteRibbonGroup);

            //Border intersection group
            m_BorderIntersectionRibbonGroup = this.GetBorderIntersectionViewModel().CreateRibbon();
            pageGroups.Add(m_BorderIntersectionRibbonGroup);

            //Dispatch group
            m_DispatchRibbonGroup = this.DispatchViewModel.CreateRibbon();
            pageGroups.Add(m_DispatchRibbonGroup);

            RibbonItems = pageGroups;
        }

        /// <summary>
        /// A null tab is ignored, and duplicates are not checked. Tabs go into _ribs, which is
        /// separate from RibbonItems.
        /// </summary>
        public void AddRibbonTab(MenuTab newMenuTab)
        {
            if (newMenuTab != null)
            {
                _ribs.Add(newMenuTab);
            }
        }

        /// <summary>
        /// The main group is light green and holds the flight planning page followed by the options
        /// page.
        /// </summary>
        private ASRibbonContextPageGroup CreateMainPageGroup()
        {
            var mainGroup = new ASRibbonContextPageGroup()
            {
                Header = RibbonStringResources.Ribbon_MainPageGroup,
                ContextColor = System.Windows.Media.Colors.LightGreen
            };

            mainGroup.Pages.Add(this.CreateFlightPlanningPage());

            mainGroup.Pages.Add(this.CreateOptionsPage());
            return mainGroup;
        }

        /// <summary>
        /// The group order is draft flight, flight plan data, RWAs, next leg, then charts. The RWAs
        /// group is added only when either of the two license checks passes.
        /// </summary>
        private ARibbonPage CreateFlightPlanningPage()
        {
            var flightPlanningPage = new ARibbonPage(RibbonStringResources.Ribbon_FlightPlanningPage, true);

            flightPlanningPage.Groups.Add(this.CreateDraftFlightGroup());
            flightPlanningPage.Groups.Add(this.CreateFlightPlanDataGroup());
            if (IsGarneRixLicenseEnabled() || IsAPGLicenseEnabled())
            {
                flightPlanningPage.Groups.Add(this.CreateRWAsGroup());
            }
            flightPlanningPage.Groups.Add(this.CreateNextLegGroup());
            flightPlanningPage.Groups.Add(this.CreateChartsGroup());
            return flightPlanningPage;
        }

        /// <summary>
        /// The options page is built with false as its second constructor argument, where the
        /// flight planning page passes true. Its groups appear in the order listed.
        /// </summary>
        private ARibbonPage CreateOptionsPage()
        {
            return new ARibbonPage(RibbonStringResources.Ribbon_OptionsPage, false)
            {
                Groups =
                {
                    this.CreateCalculationGroup(),
                    this.CreateViewGroup(),
                    this.CreatePDFOutputGroup(),
                    this.CreateSidStarOptionGroup(),
                    this.CreateFuelCalculationOptionsGroup(),
                    this.CreateOtherOptionsGroup(),
                    this.CreateATCFilingOptionsGroup()
                }
            };
        }

        /// <summary>
        /// Each of the three check boxes binds two-way to a flag reached through this view model's
        /// Flight property.
        /// </summary>
        private ARibbonGroup CreateOtherOptionsGroup()
        {
            ARibbonGroup OtherOptionsGroup = new ARibbonGroup("Other options");
            ASRibbonCheckBoxItem ALTN2OptionsItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_OtherOptionsGroup_ALTN2AsInfoOnlyItem,
                IsCheckedBinding = new Binding("Flight.ShouldAlternate2BeUsedAsInfoOnly")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };
            ASRibbonCheckBoxItem etopsETEXTItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_OtherOptionsGroup_DisableETOPS_E_ENT_E_EXT,
                IsCheckedBinding = new Binding("Flight.DisableETOPS_E_ENT_E_EXT")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };
            ASRibbonCheckBoxItem etopsETPItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_OtherOptionsGroup_DisableETPPoints,
                IsCheckedBinding = new Binding("Flight.DisableETPPoints")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };
            OtherOptionsGroup.Items.Add(ALTN2OptionsItem);
            OtherOptionsGroup.Items.Add(etopsETEXTItem);
            OtherOptionsGroup.Items.Add(etopsETPItem);
            return OtherOptionsGroup;
        }

        /// <summary>
        /// A single check box binds two-way to UseSpecifiedATCRoutingForFiling on Flight.
        /// </summary>
        private ARibbonGroup CreateATCFilingOptionsGroup()
        {
            ARibbonGroup ATCFilingGroup = new ARibbonGroup("ATC FILING options");
            ASRibbonCheckBoxItem ATCFilingItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_ATCFilingOptionsGroup_UsedSpecATCItem,
                IsCheckedBinding = new Binding("Flight.UseSpecifiedATCRoutingForFiling")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };
            ATCFilingGroup.Items.Add(ATCFilingItem);
            return ATCFilingGroup;
        }

        /// <summary>
        /// The binding paths are built with nameof, so renaming Flight or these properties updates
        /// the paths at compile time.
        /// </summary>
        private ARibbonGroup CreateFuelCalculationOptionsGroup()
        {
            ARibbonGroup FuelOptionsGroup = new ARibbonGroup("Fuel options");
            ASRibbonCheckBoxItem DisableFuelChecksItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_FuelOptionsGroup_DisableFuelChecks,
                IsCheckedBinding = new Binding($"{nameof(Flight)}.{nameof(Flight.DisableFuelChecks)}")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };

            ASRibbonCheckBoxItem UseNONJARCalculationItem = new ASRibbonCheckBoxItem()
            {
                Text = RibbonStringResources.Ribbon_Options_FuelOptionsGroup_ALTN2WithFAARules,
                IsCheckedBinding = new Binding($"{nameof(Flight)}.{nameof(Flight.UseNONJARCalculation)}")
                {
                    Source = this,
                    Mode = BindingMode.TwoWay
                }
            };

            FuelOptionsGroup.Items.Add(DisableFuelChecksItem);
            FuelOptionsGroup.Items.Add(UseNONJARCalculationItem);
            return FuelOptionsGroup;
        }

        /// <summary>
        /// Three radio buttons sit in one collection item. Each binds to a different flag of
        /// Flight.SIDSTARCalculationOptions, the object that InitializeAirports replaces for
        /// next-leg flights.
        /// </summary>
        private ARibbonGroup CreateSidStarOptionGroup()
        {
            ARibbonGroup SIDSTARGroup = new ARibbonGroup("SID/STAR options");
            // These bindings set no Mode, so the default mode of the target property applies.
            var StaticDistanceRadioButton = new ARibbonRadioButtonItem()
            {
                Text = "Static distance",
                IsCheckedBinding = new Binding("Flight.SIDSTARCalculationOptions.UseStaticSIDSTARDistance")
                {
                    Source = this,
                }
            };
            var UseLongestSidStarRadioButton = new ARibbonRadioButtonItem()
            {
                Text = "Use Longest SID/STAR",
                IsCheckedBinding = new Binding("Flight.SIDSTARCalculationOptions.UseLongestSIDSTAR")
                {
                    Source = this,
                }
            };
            var FullSidStarCalcRadioButton = new ARibbonRadioButtonItem()
            {
                Text = "Full SID/STAR calculation",
                IsCheckedBinding = new Binding("Flight.SIDSTARCalculationOptions.FullSIDSTARCalculation")
                {
                    Source = this,
                }
            };
            ARibbonRadioButtonCollectionItem SIDSTARCalculationRadioButtonCollection =
                new ARibbonRadioButtonCollectionItem()
                {
                    RadioButtonsCollection = new ObservableCollection<ARibbonRadioButtonItem>()
                    {
                        StaticDistanceRadioButton,
                        UseLongestSidStarRadioButton,
                        FullSidStarCalcRadioButton,
                    }
                };
            SIDSTARGroup.Items.Add(SIDSTARCalculationRadioButtonCollection);
            return SIDSTARGroup;
        }

        /// <summary>
        /// The output group holds an auto-generate check box bound two-way to AutoGeneratePDFs and
        /// a big button that runs UpdatePDFDocumentsCommand. It also holds a runway analysis check
        /// box bound to RunwayAnalysisViewModel.
        /// </summary>
        private ARibbonGroup CreatePDFOutputGroup()
        {
            var autoGenerateBinding = new Binding("AutoGeneratePDFs")
            {
                Mode = BindingMode.TwoWay,
                Source = this
            };
            // The constructor takes text and two bindings. This item gets an empty Binding as its
            // second one, while the runway analysis item binds it to
            // RunwayAnalysisCheckBoxIsVisible.
            var enableAutoGenerateOutput =
                new ASRibbonCheckBoxItem(RibbonStringResources.Ribbon_Options_OutputGroup_AutoGenerateItem,
                    autoGenerateBinding, new Binding());

            var generateOutputButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_Options_OutputGroup_GenerateItem, this.UpdatePDFDocumentsCommand,
                "Generate-PDF.png");

            var binding = new Binding("RunwayAnalysisCheckBoxIsVisible") { Mode = BindingMode.TwoWay, Source = this.RunwayAnalysisViewModel };
            var bindingEnabled = new Binding("RunwayAnalysisEnabled") { Mode = BindingMode.TwoWay, Source = this.RunwayAnalysisViewModel };

            var runwayAnalysisCheckBox = new ASRibbonCheckBoxItem("Runway Analysis", bindingEnabled, binding);

            return new ARibbonGroup(RibbonStringResources.Ribbon_Options_OutputGroup)
            {
                Items =
                {
                    enableAutoGenerateOutput,
                    generateOutputButton,
                    runwayAnalysisCheckBox
                }
            };
        }



        #endregion
        #endregion
    }
}
