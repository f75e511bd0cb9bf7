/*
 * Backs the fuel planning screen. It mirrors fuel figures from a CFlightDataController's flight
 * specification and flight log into bindable properties, and writes user edits back into that
 * specification, usually setting a matching override flag on the controller. The controller pushes
 * flight-specification and flight-log change events into Update. For a specification change,
 * OnFlightSpecChangedEvent re-syncs aircraft-dependent selections and restores or adopts the fuel
 * policy. For a log change, OnFlightLogChangedEvent copies calculated masses in through
 * refreshFlightLogDepedentMasses. The shared isRefreshing flag keeps masses copied in during those
 * refreshes from being turned back into a new fuel policy by updateFuelPolicy. Cruise profiles are
 * built lazily into a cached list, and every cruise, holding and alternate selection is an index
 * into that list.
 */
using TypeOfETPInput = SelnoTix.Business.Configuration.Model.TypeOfOperationSettings;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.FlightPlanning.Enums;
using SelnoTix.FlightPlanning.EventArguments;
using SelnoTix.FlightPlanning.Exceptions;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Exposes fuel planning state for data binding through RaisePropertyChanged. As an IObserver
    /// it receives controller events in Update. As an IGuideEnabledViewModel it answers
    /// CanAcceptGuideChange and GetValidationState. As an IDisposable it detaches the route's
    /// stay-item handler and disposes the controller it was given.
    /// </summary>
    public class FuelViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel, IDisposable
    {
        /// <summary>
        /// Shared logger; UpdateAircraft logs caught exceptions to it and the SelectedFuelRule
        /// setter logs each assignment at debug level.
        /// </summary>
        private static readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(FuelViewModel));
        
        #region Variables

        /// <summary>
        /// Child view model for the contingency options. SetContingencyFuelByBooleanValues creates
        /// it on first use with this instance as its argument, and this class then queries it for
        /// the contingency type and its unapplied-changes state.
        /// </summary>
        private SelnoTix.FlightPlanning.ViewModel.ContingencyFuel.ContingencyFuelViewModel m_ContingencyFuelViewModel;
     
        /// <summary>
        /// Cached RelayCommand behind RestoreStandardFuelPolicyCommand; it is created on the first
        /// read of that property and reused afterwards.
        /// </summary>
        private RelayCommand restoreDefaultsCommand;

        /// <summary>
        /// Backing field for ShowContingencyFuelOptions; SetContingencyFuelByBooleanValues can
        /// switch it on but never switches it off.
        /// </summary>
        private bool m_ShowContingencyFuelOptions;
        
        /// <summary>
        /// Label and policy pairs offered in the fuel policy picker, filled in the constructor.
        /// </summary>
        private List<KeyValuePair<string, FuelLoadPolicyType>> _fuelPolicyCollection;

        /// <summary>
        /// Backing field for AdvancedFuelSettingsIsVisible, kept as a plain bool so that a null
        /// assignment to the nullable property reads back as false.
        /// </summary>
        private bool m_AdvancedFuelSettingsIsVisible;

        /// <summary>
        /// Fixed list of two holding fuel-flow profiles. m_selectedHoldingProfile and
        /// SelectedHoldingProfileV2 are indexes into it, so index 0 is best endurance and index 1
        /// is operational.
        /// </summary>
        private readonly List<EAircraftHoldingProfileV2> m_holdingprofilesItems = new List<EAircraftHoldingProfileV2>
        {
			new EAircraftHoldingProfileV2() { FuelFlowProfile = SelnoTix.Domain.Aircraft.Entity.Profiles.FuelFlowProfile.BEST_ENDURANCE}
		,	new EAircraftHoldingProfileV2() { FuelFlowProfile = SelnoTix.Domain.Aircraft.Entity.Profiles.FuelFlowProfile.OPERATIONAL}
		};

        /// <summary>
        /// When true, the HoldingFuelNew setter only stores and announces the value. It does not
        /// mark it as a manual holding fuel entry in the flight specification.
        /// </summary>
        public bool IsHoldingFuelCalculationResult = false;

        /// <summary>
        /// Index into m_holdingprofilesItems. UpdateAircraft reads the entry at this index, so it
        /// has to be 0 or 1 whenever that method runs.
        /// </summary>
        private int m_selectedHoldingProfile;

        private readonly object refreshLock = new object();

        /// <summary>
        /// Cache of the current aircraft's cruise profiles, built by InitializeCruiseProfileItems.
        /// OnFlightSpecChangedEvent resets it to null when a new aircraft is detected, so the next
        /// read rebuilds it. The cruise, holding and alternate selection indexes all point into
        /// this list.
        /// </summary>
        private List<IEAircraftCruiseProfile> m_CruiseProfileItems;

        /// <summary>
        /// Backing field for ClimbProfileAvailable; UpdateAircraft sets it to the opposite of
        /// IsUsingCostIndex, as it does for DescentProfileAvailable.
        /// </summary>
        private bool m_ClimbProfileAvailable;

        private bool m_DescentProfileAvailable;
        
        private RunwayAnalysisViewModel m_RunwayAnalysisViewModel;

        /// <summary>
        /// Re-entrancy guard shared by the mass setters. While it is true, updateFuelPolicy returns
        /// at once, so masses can be assigned from calculated or standard values without creating a
        /// new fuel policy.
        /// </summary>
        private bool isRefreshing;
        

        #endregion

        #region FlightDataController

        /// <summary>
        /// Source and sink of all flight data used here. Nearly every property reads or writes
        /// through it, and the constructor subscribes this instance to two of its events.
        /// </summary>
        private readonly CFlightDataController m_FlightDataController;

        #endregion

        /// <summary>
        /// The order of steps matters. The aircraft and fuel policy are read first, then the taxi
        /// values, then the cruise, holding and alternate indexes. The holding/cruise link flag is
        /// taken only after both of its indexes are set, and events are subscribed before the
        /// policy list is filled. Reclearance flights return early with a two-entry policy list.
        /// </summary>
        public FuelViewModel(CFlightDataController flightController)
        {
          
            m_FlightDataController = flightController;

            // Remembering the current aircraft makes isNewAircraftSelected report false until a
            // different aircraft is chosen, so the first specification event does not rebuild
            // aircraft data.
            if (FlightDataController.Aircraft != null)
            {
                m_lastSelectedAircraft = FlightDataController.Aircraft;
            }
            //Initialize Actual fuel & fuel policy
            if (FlightSpec != null && FlightSpec.FuelPolicy != null)
            {
                if (FlightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.ManualFuelPolicy)
                {
                    // Writes the field rather than ActualFuel, so the stored manual mass is shown
                    // without going through updateFuelPolicy.
                    m_actualFuel = FlightSpec.FuelPolicy.Mass;

                    SelectedFuelPolicy = FuelLoadPolicyType.ManualFuelPolicy;
                }

                // This assignment runs for every policy type. When it differs from the field's
                // current value, the setter updates the read-only flags, clears extra fuel if
                // extra-at-destination is not the policy, and sets HasUserOverridenFuelPolicy to
                // true. It skips SetFuelPolicy because the specification already carries this
                // type.
                SelectedFuelPolicy = FlightDataController.FlightSpec.FuelPolicy.PolicyType;

                // A freshly opened screen starts with no taxi override. The taxi setters below set
                // the flag back to true, because they route through the properties; it is cleared
                // again after them.
                FlightDataController.HasUserOverridenDefaultTaxiFuel = false;
            }

            //Initialize Taxi Values
            if (FlightDataController.FlightSpec != null && flightController.FlightSpec.TaxiSpecification != null)
            {
                // Going through the property marks taxi fuel as user overridden and recomputes
                // TimeOut from FuelOut through ConvertTaxiFuelToTime.
                TaxiOutFuel = flightController.FlightSpec.TaxiSpecification.FuelOut;

                // Reads TimeOut after the fuel setter has already recomputed it, so the string
                // matches the stored minutes. The setter then only raises notifications. D4 pads
                // the minutes, e.g. 12 becomes "0012".
                TaxiOutTime = flightController.FlightSpec.TaxiSpecification.TimeOut.ToString("D4");

                // TaxiInFuel's setter also sets the override flag, which is cleared again below.
                TaxiInFuel = flightController.FlightSpec.TaxiSpecification.FuelIn;

                // The values loaded here are defaults, so the override flag is cleared again. Clearing
                // it also empties the taxi-out values, so they are put back afterwards.
                ASMass taxiOutFuel = flightController.FlightSpec.TaxiSpecification.FuelOut;
                // Both values are captured after the setters ran, so TimeOut here is the one
                // derived from FuelOut, not the one first loaded.
                int taxiOutTime = flightController.FlightSpec.TaxiSpecification.TimeOut;
                FlightDataController.HasUserOverridenDefaultTaxiFuel = false;
                flightController.FlightSpec.TaxiSpecification.FuelOut = taxiOutFuel;
                flightController.FlightSpec.TaxiSpecification.TimeOut = taxiOutTime;
            }

            // Each initializer sets its index field to 0 when no aircraft is set. Otherwise it
            // assigns through the index setter, which writes the chosen profile back into the
            // aircraft state or the holding fuel specification when the index changes.
            InitializeCruiseProfile();
            InitializeHoldingFuelCruiseProfile();
            
            // Taken after both indexes are known. While it is true, UpdateAircraft copies the
            // cruise index into the holding index, so the holding profile follows the cruise
            // profile.
            DoesHoldingFuelCruiseProfileEqualCruiseProfile = CompareHoldingFuelCruiseProfileAndCruiseProfile();
            InitializeAlternateCruiseProfile();


            // Both events arrive in Update; OnClose removes the subscription.
            FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent, false);
            FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent, false);
           

            // Update calls the contingency child view model without a null check, so it is created
            // here as part of construction.
            SetContingencyFuelByBooleanValues();
            // Depends on the contingency type, which is read from the child view model created
            // just above.
            setAdvancedFuelSettingsVisibility();
			//CompanyFuel
			var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);
			// The configuration is read for the current user; the three aliases are display names
			// taken from its feature settings.
			var featuresSetting = configuration.Features;
               
			CompanyFuelAlias = featuresSetting.CompanyFuelAlias;
			HoldingFuelAlias = featuresSetting.HoldingFuelAlias;
			ExtraFuelAlias = featuresSetting.ExtraFuelAlias;

			FuelPolicyCollection = new List<KeyValuePair<string, FuelLoadPolicyType>>();
            // Reclearance flights only offer actual fuel and minimum required; returning here also
            // skips the extra-at-destination entry that carries the configured alias.
            if (FlightSpec.IsReclearenceFlight)
            {
				FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Actual fuel", FuelLoadPolicyType.ManualFuelPolicy));
				FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Minimum required", FuelLoadPolicyType.MinimumFuelPolicy));
				return;
            }
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>(featuresSetting.ExtraFuelAlias, FuelLoadPolicyType.ExtraAtDestinationPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Actual fuel", FuelLoadPolicyType.ManualFuelPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Maximum fuel", FuelLoadPolicyType.MaximumFuelPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Minimum required", FuelLoadPolicyType.MinimumFuelPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Take off mass", FuelLoadPolicyType.TakeoffMassPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Landing mass", FuelLoadPolicyType.LandingMassPolicy));
			FuelPolicyCollection.Add(new KeyValuePair<string, FuelLoadPolicyType>("Landing fuel", FuelLoadPolicyType.LandingFuelPolicy));
		}

        /// <summary>
        /// Called from the constructor and on every flight-log change. It creates the child view
        /// model on first use, has it re-derive its contingency type from its own flags, and
        /// refreshes its bindings. It then decides whether the options panel must be opened.
        /// </summary>
        private void SetContingencyFuelByBooleanValues()
        {
            if (ContingencyFuelViewModel == null)
                ContingencyFuelViewModel = new SelnoTix.FlightPlanning.ViewModel.ContingencyFuel.ContingencyFuelViewModel(this);

            //hack to show user selected contingency type on start up
            ContingencyFuelViewModel.SetContingencyFuelByBooleanValues();

            ContingencyFuelViewModel.RaiseAllPropertyChanged();
			
			// Can only open the panel. Example: panel closed and type RCF gives an open panel;
			// panel closed and the default type keeps it closed; an open panel stays open whatever
			// the type.
			if (!ShowContingencyFuelOptions)
                ShowContingencyFuelOptions = (FuelContingencyType != SelnoTix.FlightPlanning.Enums.EFuelContingencyType.DefaultContingency);
        }

		/// <summary>
		/// Reports DefaultContingency while no child view model exists.
		/// </summary>
		public EFuelContingencyType FuelContingencyType
        {
            get
            {
                if (ContingencyFuelViewModel != null)
                    return ContingencyFuelViewModel.FuelContingencyType;

                return EFuelContingencyType.DefaultContingency;
            }
        }

        public FlightPlanning.ViewModel.ContingencyFuel.ContingencyFuelViewModel ContingencyFuelViewModel
        {
            get => m_ContingencyFuelViewModel;

            set => m_ContingencyFuelViewModel = value;
        }

        #region Private Methods

        /// <summary>
        /// Replaces FlightSpec.FuelPolicy with a new policy of the selected type, built by
        /// EFuelPolicyFactory from the given mass, the optional HHMM time string and the
        /// specification's company fuel; the other factory arguments are fixed. It returns without
        /// effect while isRefreshing is set, and it sets the flag itself around the assignment, so
        /// a nested call made while the assignment runs also returns at once.
        /// </summary>
        private void updateFuelPolicy(ASMass value, string valueTime = null)
        {
            if (isRefreshing)
            {
                return;
            }
            isRefreshing = true;
            // Example: for the extra-at-destination policy with a time entry, the mass is an empty
            // ASMass and valueTime carries a string such as "0130".
            var newPolicy = EFuelPolicyFactory.CreateFuelPolicy(SelectedFuelPolicy, value , FlightSpec.CompanyFuel, NextLegFuelPolicySettings.Carry, null, 0, "", valueTime);

            FlightSpec.FuelPolicy = newPolicy;

            isRefreshing = false;
        }

        /// <summary>
        /// Maps the selected policy to the property holding its current figure, so
        /// SelectedFuelPolicy can pass that figure to SetFuelPolicy. The company fuel policy has no
        /// case here and reaches the throwing default.
        /// </summary>
        private ASMass getMassValue()
        {
            switch (SelectedFuelPolicy)
            {
                case FuelLoadPolicyType.ExtraAtDestinationPolicy:
                    return ExtraFuelAtDestination;
                case FuelLoadPolicyType.LandingFuelPolicy:
                    return LandingFuel;
                case FuelLoadPolicyType.LandingMassPolicy:
                    return LandingMass;
                case FuelLoadPolicyType.ManualFuelPolicy:
                    return ActualFuel;
                case FuelLoadPolicyType.MaximumFuelPolicy:
                    // For the maximum and minimum policies the figure is a deviation from the
                    // limit, not an absolute fuel mass.
                    return MaximumFuelDeviation;
                case FuelLoadPolicyType.MinimumFuelPolicy:
                    return MinimumRequiredDeviation;
                case FuelLoadPolicyType.TakeoffMassPolicy:
                    return TakeOffMass;
                default:
                    throw new Exception("Unsupported fuel policy type");
            }
        }

        /// <summary>
        /// Initializes the selected cruise profile.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        private void InitializeCruiseProfile()
        {
            // Prefers the profile stored in the aircraft state, located by
            // getIndexOfSavedCruiseProfile, and falls back to the aircraft's default profile.
            // Reading CruiseProfileItems can already set the index field to the state's profile.
            // When the lookup returns that same index, the setter sees no change and neither
            // writes the state nor sets UserSelecedCruiseProfile.
            if (isAircraftSelected())
            {
                if (FlightSpec.AircraftState != null)
                {
                    // AircraftState is expected to be an EAircraftState; the same cast is used by
                    // the alternate initializer and the index setters.
                    var state = FlightSpec.AircraftState as EAircraftState;
                    if (state.CurrentCruiseProfile != null)
                    {
                        SelectedCruiseProfileIndex = getIndexOfSavedCruiseProfile(state.CurrentCruiseProfile);
                    }
                    else
                    {
                        SelectedCruiseProfileIndex = getIndexOfDefaultCruiseProfile();
                    }
                }
                else
                {
                    SelectedCruiseProfileIndex = getIndexOfDefaultCruiseProfile();
                }
            }
            else
                m_selectedCruiseProfileIndex = 0;
        }

        /// <summary>
        /// Initializes the selected holding cruise profile.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        private void InitializeHoldingFuelCruiseProfile()
        {
            // Matches the cruise profile saved in the holding fuel specification, or falls back to
            // the default profile. While holding fuel is configured read-only, the setter keeps
            // the index at its current value.
            if (isAircraftSelected())
            {
                if (FlightSpec.HoldingFuelSpecification != null && FlightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile != null)
                {
                    SelectedHoldingCruiseProfileIndex =
                        getIndexOfSavedCruiseProfile(FlightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile);
                }
                else
                {
                    SelectedHoldingCruiseProfileIndex = getIndexOfDefaultCruiseProfile();
                }
            }
            else
                m_selectedHoldingCruiseProfileIndex = 0;
        }

        /// <summary>
        /// Initializes the selected alternate cruise profile.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        private void InitializeAlternateCruiseProfile()
        {
            // Same lookup as InitializeCruiseProfile but for the alternate profile. The alternate
            // setter writes the aircraft state but sets no user-selection flag.
            if (isAircraftSelected())
            {
                if (FlightSpec.AircraftState != null)
                {
                    var state = FlightSpec.AircraftState as EAircraftState;
                    if (state.CurrentAlternateCruiseProfile != null)
                    {
                        SelectedAlternateCruiseProfileIndex = getIndexOfSavedCruiseProfile(state.CurrentAlternateCruiseProfile);
                    }
                    else
                    {
                        SelectedAlternateCruiseProfileIndex = getIndexOfDefaultCruiseProfile();
                    }
                }
                else
                {
                    SelectedAlternateCruiseProfileIndex = getIndexOfDefaultCruiseProfile();
                }
            }
            else
                m_selectedAlternateCruiseProfileIndex = 0;
        }
        /// <summary>
        /// Looks at the aircraft on the flight specification, so FlightSpec must exist;
        /// isNewAircraftSelected and UpdateAircraft read FlightDataController.Aircraft instead.
        /// </summary>
        private bool isAircraftSelected()
        {
            if (FlightSpec.Aircraft == null)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the position of the first profile flagged IsDefault. With no flagged profile the
        /// loop runs to the end and returns Count, e.g. 5 for a five-entry list. The index setters
        /// then ignore it because they require a value below Count.
        /// </summary>
        private int getIndexOfDefaultCruiseProfile()
        {
            if (!isAircraftSelected())
            {
                throw new Exception();
            }
            var index = 0;
            for (; index < CruiseProfileItems.Count; index++)
            {
                var item = CruiseProfileItems[index];

                if (item.IsDefault)
                {
                    break;
                }
            }
            return index;
        }


        /// <summary>
        /// Works in two passes. The first matches interpolated, cost-indexed and Mach-indexed
        /// profiles by Index and every other kind by Id, never across those two groups. The second
        /// matches by Name. Example: a saved profile with Index 35 matches whichever indexed entry
        /// has Index 35, interpolated or loaded.
        /// </summary>
        private int getIndexOfSavedCruiseProfile(IEAircraftCruiseProfile cruiseProfile)
        {
            for (var index = 0; index < CruiseProfileItems.Count; index++)
            {
                var item = CruiseProfileItems[index];

                if (item is EInterpolatedCruiseProfile || item is EAircraftCostIndexedCruiseProfile|| item is EAircraftMachIndexedCruiseProfile)
                {
                    if ((cruiseProfile is EInterpolatedCruiseProfile || cruiseProfile is EAircraftCostIndexedCruiseProfile || cruiseProfile is EAircraftMachIndexedCruiseProfile) && item.Index == cruiseProfile.Index)
                    {
                        return index;
                    }
                }
                else if (!(cruiseProfile is EInterpolatedCruiseProfile) && !(cruiseProfile is EAircraftCostIndexedCruiseProfile) && !(cruiseProfile is EAircraftMachIndexedCruiseProfile))
                {
                    if (item.Id == cruiseProfile.Id)
                    {
                        return index;
                    }
                }
            }
            // Catches a saved profile that the first pass could not place, for instance one whose
            // kind differs from the list entry with the same name.
            for(int index = 0; index < CruiseProfileItems.Count;index++)
            {
                var item = CruiseProfileItems[index];

                if (item.Name == cruiseProfile.Name)
                {
                    return index;
                }
            }
            // With no match at all the first entry is selected rather than a failure being
            // reported.
            return 0;
        }
        #endregion

        #region Common Public Members

        /// <summary>
        /// Aircraft seen at the last aircraft update. It is compared with
        /// FlightDataController.Aircraft to detect a new selection and passed to
        /// TypeOfAircraftChanged when the fuel policy is re-evaluated.
        /// </summary>
        private EAircraft m_lastSelectedAircraft;

        /// <summary>
        /// Returns false when neither side has an aircraft and true when one appears after none.
        /// Otherwise the answer comes from EAircraft.Equals against the current aircraft.
        /// </summary>
        private bool isNewAircraftSelected()
        {
            if (m_lastSelectedAircraft == null && FlightDataController.Aircraft == null)
            {
                return false;
            }
            //Defined new Aircraft as without regard of type, 
            //we set default cruise profile or if user selcted only new type
            if (m_lastSelectedAircraft == null)
            {
                return true;
            }
            return !m_lastSelectedAircraft.Equals(FlightDataController.Aircraft);
        }

        /// <summary>
        /// Re-syncs aircraft-dependent selections. The full mode runs after a new aircraft is
        /// detected; the holding-only mode runs when the specification was uploaded. The full mode
        /// first picks the holding fuel-flow profile from the aircraft type's holding rule. Both
        /// modes then read the climb, descent and cruise indexes from the aircraft state, link the
        /// holding index to the cruise index when flagged, and push the holding type and cruise
        /// profile into HoldingFuelSpecification. Notifications make the view reread the
        /// aircraft-dependent lists and labels.
        /// </summary>
        private void UpdateAircraft(bool onlyUpdateHoldingFuelSpecification = false)
        {
            if (FlightDataController == null)
            {
                return;
            }
            try
            {
                var cAircraft = FlightDataController.Aircraft;

                // Updated first, so later specification events compare against this aircraft even
                // if a later step throws.
                m_lastSelectedAircraft = cAircraft;

                RaisePropertyChanged(() => CruiseProfileItems);
                RaisePropertyChanged(() => ClimbProfiles);
                RaisePropertyChanged(() => DescendProfiles);
                
                if (cAircraft != null && !onlyUpdateHoldingFuelSpecification)
                {
                    var aircraftType = cAircraft.Type;
                    if (aircraftType != null && HoldingProfileItems != null)
                    {
                        // Example: a type with holding rule NAVY_5600 selects the operational
                        // entry at index 1. NAVY_2100 below selects best endurance at index 0. Any
                        // other rule keeps the current selection.
                        if (aircraftType.HoldingRule == AircraftHoldingRules.CAPT_2900_24 ||
                            aircraftType.HoldingRule == AircraftHoldingRules.NAVY_5600 ||
                            aircraftType.HoldingRule == AircraftHoldingRules.PILATUS_PC12_15)
                        {
                            var index = HoldingProfileItems.FindIndex(delegate(EAircraftHoldingProfileV2 x)
                            {
                                return x.FuelFlowProfile == SelnoTix.Domain.Aircraft.Entity.Profiles.FuelFlowProfile.OPERATIONAL;
                            });
                            m_selectedHoldingProfile = index;
                        }
                    }

                    if (aircraftType != null && HoldingProfileItems != null && aircraftType.HoldingRule == AircraftHoldingRules.NAVY_2100)
                    {
                        var index = HoldingProfileItems.FindIndex(delegate(EAircraftHoldingProfileV2 x)
                        {
                            return x.FuelFlowProfile == SelnoTix.Domain.Aircraft.Entity.Profiles.FuelFlowProfile.BEST_ENDURANCE;
                        });
                        m_selectedHoldingProfile = index;
                    }
                }

                // Built from the selected holding entry; only its fuel-flow profile is copied into
                // the new object.
                var holdingFuelAircraftSpec = new EAircraftHoldingProfileV2
                {
                    FuelFlowProfile = HoldingProfileItems[m_selectedHoldingProfile].FuelFlowProfile
                };

                if (cAircraft != null)
                {
                    var aircraftState = FlightDataController.AircraftState;

                    if (aircraftState != null)
                    {
                        // Interpolated entries are created anew on each build of the list, so an
                        // interpolated profile in the state is located by
                        // getIndexOfSavedCruiseProfile. Other profiles are found with IndexOf.
                        if (aircraftState.CurrentCruiseProfile is EInterpolatedCruiseProfile)
                        {
                            m_selectedCruiseProfileIndex = getIndexOfSavedCruiseProfile(aircraftState.CurrentCruiseProfile);
                        }
                        else
                            m_selectedCruiseProfileIndex = CruiseProfileItems.IndexOf(aircraftState.CurrentCruiseProfile);

                        // IndexOf gives -1 when the state's profile is not in the list. The index
                        // setters treat -1 as the default choice.
                        m_selectedDescendProfileIndex = DescendProfiles.IndexOf(aircraftState.CurrentDescendProfile);
                        m_selectedClimbProfileIndex = ClimbProfiles.IndexOf(aircraftState.CurrentClimbProfile);
                    }
                    RaisePropertyChanged(() => SelectedCruiseProfileIndex);
                    RaisePropertyChanged(() => SelectedClimbProfileIndex);
                    RaisePropertyChanged(() => SelectedDescendProfileIndex);

                    // Separate climb and descent choices are offered only when the aircraft type
                    // has at most one climb profile.
                    ClimbProfileAvailable = !IsUsingCostIndex();
                    DescentProfileAvailable = !IsUsingCostIndex();
                }
                // Keeps the holding cruise profile on the main cruise profile while the two
                // indexes matched at their last comparison.
                if (DoesHoldingFuelCruiseProfileEqualCruiseProfile)
                {
                    m_selectedHoldingCruiseProfileIndex = SelectedCruiseProfileIndex;
                }

                // The holding index must point into the list. A -1 or out-of-range value throws
                // here, and the catch below logs the exception and throws it again.
                var holdingCruiseProfile = CruiseProfileItems[m_selectedHoldingCruiseProfileIndex];

                if (FlightSpec != null)
                {
                    if (FlightSpec.HoldingFuelSpecification != null)
                    {
                        if (onlyUpdateHoldingFuelSpecification)
                        {
                            FlightSpec.HoldingFuelSpecification.SetHoldingFuelType(holdingFuelAircraftSpec);
                            FlightSpec.HoldingFuelSpecification.SetHoldingFuelCruiseProfile(holdingCruiseProfile);
                        }
                        else
                        {
                            FlightSpec.HoldingFuelSpecification.HoldingFuelType = holdingFuelAircraftSpec;
                            FlightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile = holdingCruiseProfile;    
                        }
                    }
                }

                RaisePropertyChanged(() => DefaultUnit);
                RaisePropertyChanged(() => GainLossString);
                RaisePropertyChanged(() => AircraftFullName);
                RaisePropertyChanged(() => AircraftShortName);
                RaisePropertyChanged(() => StandardFuelPolicy);
                RaisePropertyChanged(() => SelectedHoldingCruiseProfileIndex);
                RaisePropertyChanged(() => SelectedHoldingProfileV2);
                RaisePropertyChanged(() => BallastFuelVisible);
            }
            catch (Exception ex)
            {
                // Logged at debug level and then rethrown, so callers such as
                // OnFlightSpecChangedEvent still see the exception.
                s_log.DebugFormat("Exception occurred in UpdateAircraft method: {0}", ex.ToString());
                throw ex;
            }
        }
        
        /// <summary>
        /// Tank list used by the ballast properties. It is taken from the aircraft state when a new
        /// aircraft is detected and from a new state built from the log's ramp state on each log
        /// change. It stays null until one of those has run.
        /// </summary>
        private EFuelTankList m_FuelTankList;

        /// <summary>
        /// Copies calculated masses from the flight log into the mass properties while isRefreshing
        /// is set, so their setters store and announce the values without replacing the fuel
        /// policy. Holding, new holding and additional fuel go straight to their fields, because
        /// their setters would flag a reserve or holding override. Nothing happens while there is
        /// no flight log.
        /// </summary>
        private void refreshFlightLogDepedentMasses()
        {
            if (FlightDataController.FlightLog != null)
            {
                isRefreshing = true;
                TakeOffMass = FlightDataController.AircraftTakeOffMass;
                ActualFuel = FlightDataController.AircraftActualFuel;
                ExtraFuelAtDestination = FlightDataController.AircraftExtraFuel;
                // Formats the extra time as HHMM, e.g. 1 h 5 min becomes "0105". For a
                // non-negative span the hours part is 0 to 23, so the setter receives four digits.
                ExtraFuelTimeAtDestination = string.Format("{0:00}{1:00}", FlightDataController.FlightExtraTime.Hours, FlightDataController.FlightExtraTime.Minutes);
                LandingMass = FlightDataController.AircraftLandingMass;
                // Landing fuel is the total weight of the tanks in the on-block aircraft state.
                LandingFuel = ((EStructuralItemList<EFuelTank>)FlightDataController.FlightLog.AircraftOnBlockState.Structure.FuelTankList).TotalWeight;
                m_HoldingFuel = FlightDataController.AircraftFinalReserveFuel;
                m_HoldingFuelV2 = FlightDataController.AircraftHoldingFuel;
                RaisePropertyChanged(() => HoldingFuelNew);
                m_AdditionalFuel = FlightDataController.AircraftAdditionalFuel;
                RaisePropertyChanged(() => AdditionalFuel);
                // Kept as a deviation: actual fuel 5000 with 4200 minimum required gives 800.
                MinimumRequiredDeviation = FlightDataController.AircraftActualFuel - FlightDataController.AircraftMinimumRequiredFuel;
                RaisePropertyChanged(() => MaximumFuel);
                RaisePropertyChanged(() => TripFuel);
                RaisePropertyChanged(() => HoldingFuel);
                RaisePropertyChanged(() => this.ContingencyFuel);
                RaisePropertyChanged(() => CompanyFuel);
                RaisePropertyChanged(() => AlternateFuel);
                RaisePropertyChanged(() => AdditionalFuel);
                RaisePropertyChanged(() => TaxiOutFuel);
                RaisePropertyChanged(() => TaxiInFuel);

               isRefreshing = false;
            }
        }

        /// <summary>
        /// Unsubscribes from the controller with a null event argument and detaches the stay-item
        /// handler that OnFlightLogChangedEvent attaches.
        /// </summary>
        public override void OnClose()
        {
            base.OnClose();

            FlightDataController.Unsubscribe(this, null);

            if (FlightDataController.SelectedRoute != null)
            {
                FlightDataController.SelectedRoute.StayItemsChanged -= SelectedRoute_StayItemsChanged;
            }
        }

		#endregion

		#region RestoreStandardFuelPolicyCommand

		/// <summary>
		/// CanExecute is true only while the controller has a standard fuel policy;
		/// restoreDefaultFuelPolicy checks again and throws when it is missing.
		/// </summary>
		public ICommand RestoreStandardFuelPolicyCommand => restoreDefaultsCommand
			?? (restoreDefaultsCommand = new RelayCommand(() => { restoreDefaultFuelPolicy(); }, () => FlightDataController.StandardFuelPolicy != null));

		/// <summary>
		/// Clears the override flag before assigning the policy. Specification events restore the
		/// standard policy only while that flag is false, so they keep following the standard from
		/// then on.
		/// </summary>
		private void restoreDefaultFuelPolicy()
		{
			if (FlightDataController.StandardFuelPolicy == null)
			{
				throw new NorveTiaException("No standard fuel policy found. Can't reset!");
			}
			FlightDataController.HasUserOverridenFuelPolicy = false;
			FlightSpec.FuelPolicy = FlightDataController.StandardFuelPolicy;
		}

		#endregion

		/// <summary>
		/// Reads the user's configuration on every access. Rule selection is disabled when the type
		/// of operation is AUTOMATED; TypeOfETPInput is the alias declared for
		/// TypeOfOperationSettings.
		/// </summary>
		public bool FuelRuleSelectionEnabled
		{
			get
			{
				var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);
				var featuresSetting = configuration.Features;

				//We dont want user to be able to change Fuel Rule if is AUTOMATED
				return featuresSetting.TypeOfOperation != TypeOfETPInput.AUTOMATED;
			}
		}

		#region FlightDataController - Member

		public CFlightDataController FlightDataController => m_FlightDataController;

		#endregion

		#region MaximumFuel - Member

		/// <summary>
		/// An empty ASMass while no flight log exists, otherwise the fuel package's maximum allowed
		/// fuel.
		/// </summary>
		public ASMass MaximumFuel =>
			FlightDataController.FlightLog == null ? ASMass.Create() : FlightDataController.FlightLog.TripPackage.FuelPackage.MaximumAllowedFuel;

		#endregion

		#region CompanyFuel - Member

		/// <summary>
		/// The three aliases are set once in the constructor from the configuration's feature
		/// settings.
		/// </summary>
		public string CompanyFuelAlias { get; private set; }

		public string HoldingFuelAlias { get; private set; }

        public string ExtraFuelAlias { get; private set; }

        /// <summary>
        /// Writing company fuel counts as a fuel-policy override. Later specification events then
        /// adopt FlightSpec.FuelPolicy's type instead of restoring the standard policy.
        /// </summary>
        public ASMass CompanyFuel
		{
			get => FlightSpec.CompanyFuel;

			set
			{
				FlightDataController.HasUserOverridenFuelPolicy = true;
				// Update FlightSpec so aircraft state is updated accordingly
				FlightSpec.CompanyFuel = value;
				RaisePropertyChanged(() => CompanyFuel);
			}
		}

		/// <summary>
		/// Visible when company fuel is configured as visible or editable, so editable implies
		/// visible.
		/// </summary>
		public bool ShouldCompanyFuelBeVisible
		{
			get
			{
				var visible = false;
				var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

				if (configuration.Features.CompanyFuelVisibleBool || configuration.Features.CompanyFuelEditableBool)
				{
					visible = true;
				}
				return visible;
			}
		}

		public bool ShouldCompanyFuelBeReadOnly
		{
			get
			{
				var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

				return !configuration.Features.CompanyFuelEditableBool;
			}
		}
        /// <summary>
        /// Read from the user's configuration on every access, like the other visibility and
        /// read-only flags.
        /// </summary>
        public bool ShouldHoldingFuelBeVisible
        {
            get
            {
                var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);
                return configuration.Features.HoldingFuelVisibleBool;
            }
        }
        /// <summary>
        /// Also gates SelectedHoldingCruiseProfileIndex and SelectedHoldingProfileV2, which keep
        /// their stored index while holding fuel is read-only.
        /// </summary>
        public bool ShouldHoldingFuelBeReadOnly
        {
            get
            {
                var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

                return !configuration.Features.HoldingFuelEditableBool;
            }
        }
        #endregion

        #region Contingency Fuel - Member

        /// <summary>
        /// Shows contingency fuel as a percentage of trip fuel, adding alternate fuel to the base
        /// when the aircraft's route reserve asks for it. It is empty without trip fuel and shows
        /// "(5%)" when trip fuel is zero, which avoids dividing by zero. Example: trip 10000 lb
        /// with 500 lb contingency gives "(5%)"; adding 2000 lb alternate makes the base 12000 and
        /// gives "(4%)".
        /// </summary>
        public string ContPercentage
		{
			get
			{
				if (TripFuel == null)
				{
					return "";
				}
				if (Math.Abs(TripFuel.In<Pound>()) <= double.Epsilon)
				{
					return "(5%)";
				}

				var fuelToContigencyPercentageCalculation = TripFuel;

				if (ShouldAlternateFuelBeIncludedInContingencyPercentage())
				{
					fuelToContigencyPercentageCalculation += AlternateFuel;
				}

				var percentage = new System.Text.StringBuilder();

				// Both masses are converted to pounds, so the ratio does not depend on the display
				// unit. Math.Round rounds halves to even here, so 2.5 becomes 2.
				percentage.AppendFormat("({0}%)", Math.Round(100 * this.ContingencyFuel.In<Pound>() / fuelToContigencyPercentageCalculation.In<Pound>(), 0));

				return percentage.ToString();
			}
		}

        /// <summary>
        /// Uses ordinal suffix checks, so only an upper-case "A" or "AT" at the end counts. A
        /// missing aircraft or an empty reserve string means alternate fuel is left out.
        /// </summary>
        private Boolean ShouldAlternateFuelBeIncludedInContingencyPercentage()
        {
            string routeReserve = FlightDataController?.Aircraft?.RouteReserve;
            if (string.IsNullOrEmpty(routeReserve))
            {
                return false;
            }

            return routeReserve.EndsWith("A", StringComparison.Ordinal) || routeReserve.EndsWith("AT", StringComparison.Ordinal);
        }

        #endregion

        #region Minimum Required Deviation

        /// <summary>
        /// Holds actual fuel minus minimum required fuel, copied in by
        /// refreshFlightLogDepedentMasses. It starts at zero and is reset to zero when the minimum
        /// policy is selected.
        /// </summary>
        private ASMass minimumFuelDeviation = ASMass.Create();
        public ASMass MinimumRequiredDeviation
		{ 
			get => minimumFuelDeviation;

			set
			{
				// ASMass values are compared with !=. Under the minimum policy a changed deviation
				// becomes the policy mass through updateFuelPolicy.
				if (value != minimumFuelDeviation)
				{
					minimumFuelDeviation = value;

                    if (SelectedFuelPolicy == FuelLoadPolicyType.MinimumFuelPolicy)
                    {
                        updateFuelPolicy(value);
                    }

					RaisePropertyChanged(() => this.MinimumRequiredDeviation);
				}
			}
		}
        #endregion

        #region Maximum Fuel Deviation

        /// <summary>
        /// Within this class only OnFlightSpecChangedEvent writes this value, from a standard
        /// policy of the maximum type; the flight log refresh does not touch it.
        /// </summary>
        private ASMass maximumFuelDeviation = ASMass.Create();
        public ASMass MaximumFuelDeviation
		{ 
			get => maximumFuelDeviation;

			set
			{
				if (value != maximumFuelDeviation)
				{
					maximumFuelDeviation = value;

                    if (SelectedFuelPolicy == FuelLoadPolicyType.MaximumFuelPolicy)
                    {
                        updateFuelPolicy(value);
                    }

					RaisePropertyChanged(() => this.MaximumFuelDeviation);
				}
			}
		}
        #endregion

        #region Extra Fuel at Destination

        private ASMass m_extraFuelAtDestination;
		/// <summary>
		/// Filled from the flight log's extra fuel during refresh and reset to an empty ASMass when
		/// another policy is chosen. Only under the extra-at-destination policy does an edit become
		/// the policy mass.
		/// </summary>
		public ASMass ExtraFuelAtDestination
		{ 
			get => m_extraFuelAtDestination;
		
			set
			{
				if (value != ExtraFuelAtDestination)
				{
					m_extraFuelAtDestination = value;

				    if (SelectedFuelPolicy == FuelLoadPolicyType.ExtraAtDestinationPolicy)
				    {
				        updateFuelPolicy(value);
				    }

                    RaisePropertyChanged(() => ExtraFuelAtDestination);
				}
			}
		}

		private string m_extraFuelTimeAtDestination;
		public string ExtraFuelTimeAtDestination
		{
			get
			{
				return m_extraFuelTimeAtDestination;
			}

			set
			{
				// Anything other than exactly four digits, including null, is stored as "0000";
				// e.g. "130" becomes "0000", while "0130" is kept.
				if (value == null || value.Length != 4 || !value.All(char.IsDigit))
				{
					value = "0000";
				}

				if (value != ExtraFuelTimeAtDestination)
				{
                    m_extraFuelTimeAtDestination = value;
          
					// Under the extra-at-destination policy a changed time creates a policy with
					// an empty mass and this time string.
					if (SelectedFuelPolicy == FuelLoadPolicyType.ExtraAtDestinationPolicy)
					{
						updateFuelPolicy(new SelnoTix.Utility.ASUnits.ASMass.ASMass(), value);
					}

					RaisePropertyChanged(() => ExtraFuelTimeAtDestination);
				}
			}
		}

		public Visibility ExtraFuelTimeAtDestinationVisible
		{
			get
			{
				// Collapsed when there is no controller or when the configuration switches extra
				// fuel time off.
				var visible = Visibility.Collapsed;
				if (FlightDataController == null)
				{
					return visible;
				}
				var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

				if (configuration.Features.ExtraFuelTimeOnBool)
				{
					visible = Visibility.Visible;
				}
				return visible;
			}
		}

        #endregion

        #region Ballast Tank 

        public Visibility BallastFuelVisible
        {
            get
            {
                var visible = Visibility.Collapsed;
                if (FlightDataController == null)
                {
                    return visible;
                }

                // Visible only when the controller reports that the aircraft uses a ballast tank.
                if (FlightDataController.AircraftUseBallastTank)
                {
                    visible = Visibility.Visible;
                }

                return visible;
            }
        }

        public ASMass BallastFuelTankCapacity
        {
            get
            {
                // Capacity of the first ballast tank in m_FuelTankList. It is zero when the list
                // is not loaded yet, no tank is a ballast tank, or the specification has no
                // capacity.
                ASMass ballastFuelTankCapacity = m_FuelTankList?.Where(f => f.IsBallastTank)
                    .FirstOrDefault()
                    ?.FuelTankSpecification?.MaxCapacity;

                return ballastFuelTankCapacity ?? ASMass.Zero;
            }
        }

        /// <summary>
        /// Reads the controller's total ballast fuel. The setter ignores null and any value that
        /// BiggerThan and SmallerThan with argument 1 both reject against the current total.
        /// Otherwise it rewrites every ballast tank and hands the complete tank list to
        /// SetFuelDistribution.
        /// </summary>
        public ASMass BallastFuel
        {
            get => FlightDataController.AircraftTotalBallastFuel;
            set
            {
                var newValue = value;
                if (newValue == null)
                {
                    return;
                }

                if (newValue.BiggerThan(BallastFuel, 1) || newValue.SmallerThan(BallastFuel, 1))
                {
                    var tankList = new List<EFuelTank>();
                    // m_FuelTankList must already be loaded. Every tank, ballast or not, goes into
                    // the list, so SetFuelDistribution receives the whole set.
                    foreach (var tank in m_FuelTankList)
                    {
                        if (tank.IsBallastTank)
                        {
                            var maxCapacity = tank.FuelTankSpecification.MaxCapacity;

                            if (newValue.BiggerThan(maxCapacity, 1))
                            {
                                newValue = maxCapacity;
                            }

                            // The ballast is capped at capacity, and regular fuel is trimmed to
                            // the space left. Example: capacity 1000 and request 1200 give ballast
                            // 1000 and regular fuel 0. A request of 300 with 900 regular fuel
                            // leaves 700 space, so regular fuel becomes 700.
                            ASMass availableSpace = maxCapacity - newValue;
                            ASMass currentFuelAmount = tank.CurrentFuelAmount;
                            if (currentFuelAmount.BiggerThan(availableSpace, 1))
                            {
                                currentFuelAmount = availableSpace;
                            }

                            tank.CurrentFuelAmount = currentFuelAmount;
                            tank.CurrentBallastAmount = newValue;
                        }

                        tankList.Add(tank);
                    }
                    FlightDataController.SetFuelDistribution(tankList);
                }
            }
        }


        #endregion

        #region Actual Fuel

        /// <summary>
        /// Null until a flight log with a fuel package exists. GetValidationState compares total
        /// fuel against this value.
        /// </summary>
        public ASMass MinimumRequiredFuel
        {
            get
            {
                if (FlightDataController == null 
                    || FlightDataController.FlightLog == null 
                    || FlightDataController.FlightLog.TripPackage == null 
                    || FlightDataController.FlightLog.TripPackage.FuelPackage == null)
                {
                    return null;
                }
                return FlightDataController.AircraftMinimumRequiredFuel;
            }
        }

        private ASMass m_actualFuel;
        /// <summary>
        /// The policy is rebuilt only when the value moves by more than 1 in the aircraft's default
        /// unit, with null counted as 0. Example: 5000 to 5000.6 kg stores and announces the new
        /// mass but keeps the existing policy.
        /// </summary>
        public ASMass ActualFuel
        {
            get => m_actualFuel;

            set
            {
                if (value != m_actualFuel)
                {
                    double oldValue = m_actualFuel == null ? 0 : m_actualFuel.In(DefaultUnit);
                    double newValue = value == null ? 0 : value.In(DefaultUnit);
                    m_actualFuel = value;

                    if (SelectedFuelPolicy == FuelLoadPolicyType.ManualFuelPolicy && Math.Abs(oldValue - newValue) > 1)
                    {
                        updateFuelPolicy(value);  
                    }
                
                    RaisePropertyChanged(() => ActualFuel);
                }        
            }
        }

        #endregion

        #region Landing Mass

        private ASMass m_landingMass;
        /// <summary>
        /// Filled from AircraftLandingMass during refresh with updateFuelPolicy suppressed. Under
        /// the landing mass policy a user edit becomes the policy mass.
        /// </summary>
        public ASMass LandingMass
        {
            get => m_landingMass;
            
            set
            {
                if (value != m_landingMass )
                {
                    m_landingMass = value;

	                if (SelectedFuelPolicy == FuelLoadPolicyType.LandingMassPolicy)
	                {
						updateFuelPolicy(value);
					}

					RaisePropertyChanged(() => this.LandingMass);
                }
            }
        }

        #endregion

        #region Take Off Mass

        private ASMass m_takeOffMass;
        /// <summary>
        /// Filled from AircraftTakeOffMass during refresh. Under the take-off mass policy an edit
        /// becomes the policy mass.
        /// </summary>
        public ASMass TakeOffMass
        {
            get => m_takeOffMass;
           
            set
            {
                if (value != m_takeOffMass)
                {
                    m_takeOffMass = value;

					if (SelectedFuelPolicy == FuelLoadPolicyType.TakeoffMassPolicy)
	                {
						updateFuelPolicy(value);
					}

					RaisePropertyChanged(() => this.TakeOffMass);
                }
            }
        }

        #endregion

        #region Landing Fuel

        private ASMass m_landingFuel;
        /// <summary>
        /// Filled from the on-block tank total during refresh. Under the landing fuel policy an
        /// edit becomes the policy mass.
        /// </summary>
        public ASMass LandingFuel
        {
            get => m_landingFuel;
            
            set
            {
                if (value != m_landingFuel)
                {
                    m_landingFuel = value;

					if (SelectedFuelPolicy == FuelLoadPolicyType.LandingFuelPolicy)
	                {
						updateFuelPolicy(value);
					}

					RaisePropertyChanged(() => this.LandingFuel);
                }
            }
        }

        #endregion



        #region Advanced fuel settings toggle

        /// <summary>
        /// Opens the advanced section only for the RCF and ERA contingency types. In this class it
        /// is called only from the constructor, so later contingency changes do not open or close
        /// the section through it.
        /// </summary>
        private void setAdvancedFuelSettingsVisibility()
        {
            AdvancedFuelSettingsIsVisible =
                FuelContingencyType == SelnoTix.FlightPlanning.Enums.EFuelContingencyType.RCF ||
                FuelContingencyType == SelnoTix.FlightPlanning.Enums.EFuelContingencyType.ERA;
        }

        #endregion

        #region Contingency Fuel - Member

        /// <summary>
        /// Read-only flags for the policy-specific inputs. All start true, and UpdateIsReadOnly
        /// clears the one that matches the selected policy.
        /// </summary>
        private bool _actualFuelIsReadOnly = true;
        private bool _extraFuelIsReadOnly = true;
        private bool _landingFuelIsReadOnly = true;
        private bool _landingMassIsReadOnly = true;
        private bool _takeOffMassIsReadOnly = true;

        public bool UseDefaultContingencyFuel
        {
            get => m_UseDefaultContingencyFuel;
            
            set 
            {
                RaisePropertyChanged(() => UseDefaultContingencyFuel);
            }
        }

        private bool m_UseDefaultContingencyFuel;
        /// <summary>
        /// Raises a notification on every assignment, including when the value is unchanged.
        /// </summary>
        public bool ShowContingencyFuelOptions
        {
            get => m_ShowContingencyFuelOptions;
            
            set
            {
                m_ShowContingencyFuelOptions = value;

                RaisePropertyChanged("ShowContingencyFuelOptions");
            }
        }
      
        public double? ECONCostIndex => FlightDataController.ECONCostIndex;
       
        public IEnumerable<IEFuelRule> FuelRules => FlightDataController.FuelRules;
       
        /// <summary>
        /// Ignores null and re-selection of the current rule. A real change marks the fuel rule as
        /// user overridden before storing it on the controller.
        /// </summary>
        public IEFuelRule SelectedFuelRule
        {
            get => FlightDataController.CurrentFuelRule;

            set
            {
                s_log.DebugFormat("SETTING SELECTED FUELRULE TO: {0}", value);
                if (value == null || FlightDataController.CurrentFuelRule == value)
                {
                    return;
                }

                FlightDataController.HasUserOverriddenFuelRule = true;
                FlightDataController.CurrentFuelRule = value;
            }
        }

        #endregion

        #region Fuel policy collection

        /// <summary>
        /// A new list is built on every read. It is empty when there is no aircraft type or when
        /// the type has more than one climb profile.
        /// </summary>
        public List<IEAircraftDescendProfile> DescendProfiles
        {
            get
            {
                if (AircraftType != null && !IsUsingCostIndex())
                {
                    return AircraftType.DescendProfileList.Cast<IEAircraftDescendProfile>().ToList();
                }

                return new List<IEAircraftDescendProfile>();

            }
        }

        /// <summary>
        /// AircraftType must not be null here. More than one climb profile is treated as cost-index
        /// operation, which hides the separate climb and descent choices.
        /// </summary>
        private bool IsUsingCostIndex()
        {
            if (AircraftType.ClimbProfileList.Count() > 1)
            {
                return true;
            }

            return false;
        }

        public List<IEAircraftClimbProfile> ClimbProfiles
        {
            get
            {
                if (AircraftType != null && !IsUsingCostIndex())
                {
                    return AircraftType.ClimbProfileList.Cast<IEAircraftClimbProfile>().ToList();
                }

                return new List<IEAircraftClimbProfile>();

            }
        }

       
        /// <summary>
        /// Only assigning a different list instance raises a notification; Add calls on the current
        /// list do not.
        /// </summary>
        public List<KeyValuePair<string, FuelLoadPolicyType>> FuelPolicyCollection
        {
            get => _fuelPolicyCollection;
            set
            {
                if(_fuelPolicyCollection == value)
                    return;
                
                _fuelPolicyCollection = value;
                RaisePropertyChanged(() => FuelPolicyCollection);
            }
        }

        #endregion


        #region Fuel policy collection properties

        private int m_selectedClimbProfileIndex;
        /// <summary>
        /// -1 is stored and announced without touching the aircraft state. Any other changed value
        /// writes ClimbProfiles at that index into the state, so it must lie inside that list.
        /// </summary>
        public int SelectedClimbProfileIndex
        {
            get => m_selectedClimbProfileIndex;
            
            set
            {
                
                if (value == -1) //since we want default
                {
                    m_selectedClimbProfileIndex = value;
                    RaisePropertyChanged(() => SelectedClimbProfileIndex);
                    return;
                }
                
                if (value != SelectedClimbProfileIndex && value != -1)
                {
                    m_selectedClimbProfileIndex = value;
                    
                    (FlightSpec.AircraftState as EAircraftState).CurrentClimbProfile = ClimbProfiles[SelectedClimbProfileIndex];
                    
                    RaisePropertyChanged(() => SelectedClimbProfileIndex);
                }
            }
        }

        private int m_selectedDescendProfileIndex;
        /// <summary>
        /// Same rules as SelectedClimbProfileIndex, applied to DescendProfiles and the state's
        /// descend profile.
        /// </summary>
        public int SelectedDescendProfileIndex
        {
            get => m_selectedDescendProfileIndex;
            
            set
            {
                if (value == -1) //since we want default
                {
                    m_selectedDescendProfileIndex = value;
                    RaisePropertyChanged(() => SelectedDescendProfileIndex);
                    return;
                }
                
                
                if (value != SelectedDescendProfileIndex)
                {
                    m_selectedDescendProfileIndex = value;
                    (FlightSpec.AircraftState as EAircraftState).CurrentDescendProfile =
                        DescendProfiles[SelectedDescendProfileIndex];
                    RaisePropertyChanged(() => SelectedDescendProfileIndex);
                }
            }
        }

        public double GainLoss => FlightDataController.GainLoss;
       
        /// <summary>
        /// Formatted with the specification user's settings; UpdateAircraft re-announces it after
        /// an aircraft change.
        /// </summary>
        public string GainLossString => new Domain.ASFlight.Entity.GainLoss.EGainLossFormatProvider(FlightSpec.User).FormatGainLossString(GainLoss);

        /// <summary>
        /// The aircraft type's weight unit, or pounds when no aircraft is set. ActualFuel measures
        /// its change threshold in this unit.
        /// </summary>
        public IMassUnit DefaultUnit
        {
            get
            {
                if (FlightDataController.Aircraft != null)
                {
                    return FlightDataController.Aircraft.Type.WeightUnit;
                }
                return new Pound();    
            }
        }

       
        /// <summary>
        /// A new collection holding pounds and kilograms is created on every read.
        /// </summary>
        public ObservableCollection<IMassUnit> AvailableFuelUnits { get
            {
                var units = new ObservableCollection<IMassUnit>();

                units.Add(new Pound());
                units.Add(new Kilogram());

                return units;
            }
        }

        /// <summary>
        /// Gives the localised name of the standard policy type, with the minimum gain/loss
        /// appended when it is positive. A type without a case gives an empty name, and a missing
        /// standard policy gives the missing-or-unknown text.
        /// </summary>
        public string StandardFuelPolicy
        {
            get
            {
                if (FlightDataController.StandardFuelPolicy != null)
                {
                    var policy = FlightDataController.StandardFuelPolicy.PolicyType;

                    var msg = "";

                    switch (policy)
                    {
                        case FuelLoadPolicyType.CompanyFuelPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_CompanyFuelPolicyValue;
                            break;
                        case FuelLoadPolicyType.ExtraAtDestinationPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_ExtraAtDestinationPolicyValue;
                            break;
                        case FuelLoadPolicyType.LandingFuelPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_LandingFuelPolicyValue;
                            break;
                        case FuelLoadPolicyType.LandingMassPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_LandingMassPolicyValue;
                            break;
                        case FuelLoadPolicyType.ManualFuelPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_ManualFuelPolicyValue;
                            break;
                        case FuelLoadPolicyType.MaximumFuelPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_MaximumFuelPolicyValue;
                            break;
                        case FuelLoadPolicyType.MinimumFuelPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_MinimumFuelPolicyValue;
                            break;
                        case FuelLoadPolicyType.TakeoffMassPolicy:
                            msg = FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_TakeoffMassPolicyValue;
                            break;
                    }

                    if (FlightDataController.StandardFuelPolicy.MinimumGainLoss > 0)
                    {
                        var gainFormatProvider = new Domain.ASFlight.Entity.GainLoss.EGainLossFormatProvider(FlightSpec.User);
                        msg += " (Min. gain/loss: " + gainFormatProvider.FormatGainLossString(FlightDataController.StandardFuelPolicy.MinimumGainLoss) + ")";
                    }

                    return msg;
                }

                return FlightPlanning.Strings.FuelViewModel_DefaultFuelPolicy_MissingOrUnknownFuelPolicyValue;
            }
        }

        #endregion

        #region Common Fuel Parameters

        /// <summary>
        /// Each read goes through the controller, so a replaced specification is seen immediately.
        /// </summary>
        public EFlightSpecification FlightSpec => FlightDataController.FlightSpec;

	    public EFlightLog FlightLog => FlightDataController.FlightLog;

		/// <summary>
		/// Null while no flight log exists; ContPercentage returns an empty string in that case.
		/// </summary>
		public ASMass TripFuel => FlightDataController.FlightLog == null ? null : FlightDataController.AircraftTripFuel;

        /// <summary>
        /// Holds the final reserve fuel: refresh copies AircraftFinalReserveFuel into the field. A
        /// user edit writes FinalReserveMass and flags a reserve override, while null and unchanged
        /// values are ignored.
        /// </summary>
        public ASMass HoldingFuel
        {
            get => m_HoldingFuel;
            set
            {
                if (value != null && value != HoldingFuel)
                {
                    m_HoldingFuel = value;
                    FlightDataController.HasUserOverriddenReserveFuel = true;
                    FlightSpec.ReserveFuelSpecification.FinalReserveMass = value;
                    RaisePropertyChanged(() => HoldingFuel);
                }
            }
        }

        private ASMass m_AdditionalFuel;
        /// <summary>
        /// User edits become the reserve specification's additional reserve mass and flag a reserve
        /// override; refresh writes the field directly and avoids that flag.
        /// </summary>
        public ASMass AdditionalFuel
        {
            get => m_AdditionalFuel;
          
            set
            {
                if (value != null && value != m_AdditionalFuel)
                {
                    m_AdditionalFuel = value;
                    FlightDataController.HasUserOverriddenReserveFuel = true;
                    FlightSpec.ReserveFuelSpecification.AdditionalReserveMass = value;
                    RaisePropertyChanged(() => AdditionalFuel);
                }
            }
        }

        #endregion

        #region Taxi

        /// <summary>
        /// Reads straight from the taxi specification. The setter creates a taxi specification
        /// sharing the flight specification's transaction controller when none exists. It then
        /// marks taxi fuel as user overridden and derives TimeOut from the new fuel, so the two
        /// values match.
        /// </summary>
        public ASMass TaxiOutFuel
        {
            get
            {
                if (m_FlightDataController.FlightSpec == null ||
                    m_FlightDataController.FlightSpec.TaxiSpecification == null)
                {
                    return null;
                }

                return m_FlightDataController.FlightSpec.TaxiSpecification.FuelOut;
            }

            set
            {
                if (m_FlightDataController.FlightSpec == null)
                {
                    return;
                }

                if (m_FlightDataController.FlightSpec.TaxiSpecification == null)
                {
                    //make new
                    m_FlightDataController.FlightSpec.TaxiSpecification = new ETaxiSpecification()
                    {
                        TransactionController = m_FlightDataController.FlightSpec.TransactionController
                    };
                }

                m_FlightDataController.HasUserOverridenDefaultTaxiFuel = true;

                m_FlightDataController.FlightSpec.TaxiSpecification.FuelOut = value;
                m_FlightDataController.FlightSpec.TaxiSpecification.TimeOut = ConvertTaxiFuelToTime(m_FlightDataController.FlightSpec, value);
            
                RaisePropertyChanged(() => TaxiOutFuel);
                RaisePropertyChanged(() => TaxiOutTime);
            }
        }
        /// <summary>
        /// Shows the stored minutes as four zero-padded digits. The setter writes the
        /// specification, derives FuelOut from the time and flags an override only when the parsed
        /// minutes differ. Null or input with a non-digit becomes "0000". Length is not checked, so
        /// "15" is taken as 15 minutes.
        /// </summary>
        public string TaxiOutTime
        {
            get
            {
                if (m_FlightDataController.FlightSpec == null ||
                    m_FlightDataController.FlightSpec.TaxiSpecification == null)
                {
                    return null;
                }

                return m_FlightDataController.FlightSpec.TaxiSpecification.TimeOut.ToString("D4");
            }

            set
            {
                if (value == null ||  !value.All(char.IsDigit))
                {
                    value = "0000";
                }

                // TryParse yields 0 on failure, so a missing specification (null getter) and an
                // empty string both compare as 0.
                int.TryParse(TaxiOutTime, out int old);
                int.TryParse(value, out int newTime);

                if (old != newTime)
                {
                    m_FlightDataController.FlightSpec.TaxiSpecification.TimeOut = newTime;
                    m_FlightDataController.FlightSpec.TaxiSpecification.FuelOut = ConvertTaxiTimeToFuel(m_FlightDataController.FlightSpec, newTime);

                    m_FlightDataController.HasUserOverridenDefaultTaxiFuel = true;
                }

                RaisePropertyChanged(() => TaxiOutTime);
                RaisePropertyChanged(() => TaxiOutFuel);
            }
        }
        /// <summary>
        /// Asks MTaxiManager for the taxi combination with the given time and zero fuel, and
        /// returns the pair's key as the fuel. It returns zero when there is no specification or no
        /// result.
        /// </summary>
        private ASMass ConvertTaxiTimeToFuel(EFlightSpecification flightSpec, int timeInMinutes)
        {
            if (flightSpec == null)
            {
                return ASMass.Zero;
            }

            var configurationCombination = MTaxiManager.CalculateTaxi(flightSpec, timeInMinutes, 0);

            if (configurationCombination == null)
            {
                return ASMass.Zero;
            }

            return configurationCombination.Value.Key;
        }

        /// <summary>
        /// Converts the fuel to the aircraft's weight unit and rounds it to a whole number before
        /// asking for the matching time, which is the pair's value. Example: 152.6 is passed as
        /// 153. It returns 0 without a specification or a result.
        /// </summary>
        private int ConvertTaxiFuelToTime(EFlightSpecification flightSpec, ASMass fuelValue)
        {
            if (flightSpec == null)
            {
                return 0;
            }

            int fuelInAircraftWeightUnits = (int)Math.Round(fuelValue.In(flightSpec.Aircraft.Type.WeightUnit), 0);
            var configurationCombination = MTaxiManager.CalculateTaxi(flightSpec, 0, fuelInAircraftWeightUnits);

            if (configurationCombination == null)
            {
                return 0;
            }
            
            return configurationCombination.Value.Value;
        }

        public Visibility TaxiOutTimeVisible
        {
            get
            {
                // Collapsed without a controller or when the configuration hides taxi fuel time.
                var visible = Visibility.Collapsed;
                if (FlightDataController != null)
                {
                    var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

                    if (configuration.Features.TaxiFuelTimeVisibleBool)
                    {
                        visible = Visibility.Visible;
                    }
                }
                return visible;
            }
        }

        public bool TaxiOutTimeIsReadOnly
        {
            get
            {
                // Read-only unless the configuration marks taxi time as editable, and also
                // read-only without a controller.
                var readonlyValue = true;
                if (FlightDataController != null)
                {
                    var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(FlightDataController.User);

                    if (configuration.Features.TaxiFuelTimeEditableBool)
                    {
                        readonlyValue = false;
                    }
                }
                return readonlyValue;
            }
        }

        /// <summary>
        /// Same creation and override rules as TaxiOutFuel, but no time is derived for taxi-in.
        /// </summary>
        public ASMass TaxiInFuel
        {
            get
            {
                if (m_FlightDataController.FlightSpec == null ||
                    m_FlightDataController.FlightSpec.TaxiSpecification == null)
                {
                    return null;
                }

                return m_FlightDataController.FlightSpec.TaxiSpecification.FuelIn;
            }

            set
            {
                if (m_FlightDataController.FlightSpec == null)
                {
                    return;
                }

                if (m_FlightDataController.FlightSpec.TaxiSpecification == null)
                {
                    //make new
                    m_FlightDataController.FlightSpec.TaxiSpecification = new ETaxiSpecification()
                    {
                        TransactionController = m_FlightDataController.FlightSpec.TransactionController
                    };
                }

                m_FlightDataController.HasUserOverridenDefaultTaxiFuel = true;

                m_FlightDataController.FlightSpec.TaxiSpecification.FuelIn = value;
                RaisePropertyChanged(() => TaxiInFuel);
            }
        }

        /// <summary>
        /// Taxi fuel cannot be edited on reclearance flights.
        /// </summary>
        public bool ShouldTaxiFuelBeEnabled => FlightDataController != null && FlightSpec != null && !FlightSpec.IsReclearenceFlight;
		#endregion

		#region Alternate Fuel

		/// <summary>
		/// Null unless the fuel package holds both alternate fuels; then it returns the package's
		/// calculated alternate fuel. ContPercentage adds it to the base when the route reserve
		/// asks for that.
		/// </summary>
		public ASMass AlternateFuel
		{
			get
			{
				if (FlightDataController.FlightLog == null ||
					FlightDataController.FlightLog.TripPackage.FuelPackage == null ||
					FlightDataController.FlightLog.TripPackage.FuelPackage.Alt1Fuel == null ||
					FlightDataController.FlightLog.TripPackage.FuelPackage.Alt2Fuel == null)
				{
					return null;
				}
				return FlightDataController.FlightLog.TripPackage.FuelPackage.CalcAlternateFuel;
			}
		}
		#endregion

		#region Contingency Fuel
		/// <summary>
		/// Null while no flight log exists; ContPercentage divides this value by the trip-based
		/// fuel.
		/// </summary>
		public ASMass ContingencyFuel
        {
            get
            {
                if (FlightDataController.FlightLog == null)
                {
                    return null;
               }
               
               return FlightDataController.AircraftContingencyFuel;
            }
        }
        #endregion

        #region Final Reserve Fuel
        private ASMass m_HoldingFuel;

		private ASMass m_HoldingFuelV2 = ASMass.Create();
        /// <summary>
        /// Reads the controller's holding fuel while a flight log exists. Unless
        /// IsHoldingFuelCalculationResult is set, an assignment counts as a manual entry: it flags
        /// a holding override and stores the value as the manual holding fuel with IsFuelManuel
        /// true.
        /// </summary>
        public ASMass HoldingFuelNew
        {
            get
            {
                if (FlightDataController.FlightLog == null)
                {
                    return null;
                }

                return FlightDataController.AircraftHoldingFuel;
            }
            set
            {
                m_HoldingFuelV2 = value;
                RaisePropertyChanged(()=>this.HoldingFuelNew);
                if(IsHoldingFuelCalculationResult == false)
                {
                    FlightDataController.HasUserOverriddenHoldingFuel = true;
                    FlightSpec.HoldingFuelSpecification.IsFuelManuel = true;
                    FlightSpec.HoldingFuelSpecification.HoldingFuelManuel = value;
                }
            }
        }
        #endregion

        #region Extra Fuel
        public ASMass ExtraFuel
        {
            get
            {
                if (FlightDataController.FlightLog == null)
                {
                    return null;
               }
               
               return FlightDataController.AircraftExtraFuel;
            }
        }
        #endregion

        #region Fuel Policy

        /// <summary>
        /// Each read-only flag raises a notification only when its value actually changes.
        /// </summary>
        public Boolean ExtraFuelIsReadOnly
        {
            get
            {
                return _extraFuelIsReadOnly;
            }
            set
            {
                if (_extraFuelIsReadOnly == value) return;
                _extraFuelIsReadOnly = value;
                RaisePropertyChanged(() => this.ExtraFuelIsReadOnly);
            }
        }

        public Boolean ActualFuelIsReadOnly
        {
            get
            {
                return _actualFuelIsReadOnly;
            }
            set
            {
                if (_actualFuelIsReadOnly == value) return;
                _actualFuelIsReadOnly = value;
                RaisePropertyChanged(() => this.ActualFuelIsReadOnly);
            }
        }

        public Boolean LandingFuelIsReadOnly
        {
            get
            {
                return _landingFuelIsReadOnly;
            }
            set
            {
                if (_landingFuelIsReadOnly == value) return;
                _landingFuelIsReadOnly = value;
                RaisePropertyChanged(() => LandingFuelIsReadOnly);
            }
        }

        public Boolean LandingMassIsReadOnly
        {
            get
            {
                return _landingMassIsReadOnly;
            }
            set
            {
                if (_landingMassIsReadOnly == value) return;
                _landingMassIsReadOnly = value;
                RaisePropertyChanged(() => LandingMassIsReadOnly);
            }
        }

        public Boolean TakeOffMassIsReadOnly
        {
            get
            {
                return _takeOffMassIsReadOnly;
            }
            set
            {
                if (_takeOffMassIsReadOnly == value) return;
                _takeOffMassIsReadOnly = value;
                RaisePropertyChanged(() => TakeOffMassIsReadOnly);
            }
        }

        /// <summary>
        /// Unlocks only the input of the given policy. The maximum, minimum and company policies
        /// leave all five inputs locked. Example: LandingFuelPolicy clears LandingFuelIsReadOnly
        /// and sets the other four.
        /// </summary>
        private void UpdateIsReadOnly(FuelLoadPolicyType type)
        {
            ExtraFuelIsReadOnly = type != FuelLoadPolicyType.ExtraAtDestinationPolicy;
            ActualFuelIsReadOnly = type != FuelLoadPolicyType.ManualFuelPolicy;
            TakeOffMassIsReadOnly = type != FuelLoadPolicyType.TakeoffMassPolicy;
            LandingFuelIsReadOnly = type != FuelLoadPolicyType.LandingFuelPolicy;
            LandingMassIsReadOnly = type != FuelLoadPolicyType.LandingMassPolicy;
        }

        private FuelLoadPolicyType m_selectedFuelPolicy;
        /// <summary>
        /// The order matters. Read-only flags come first, so extra fuel and its time are cleared
        /// whenever the new policy is not extra-at-destination. Next come the override flag and the
        /// field, then a zero reset for the minimum deviation. Last, SetFuelPolicy receives the
        /// figure from getMassValue unless the specification already has this type.
        /// </summary>
        public FuelLoadPolicyType SelectedFuelPolicy
        {
            get => m_selectedFuelPolicy;
            
            set
            {
                if (value != SelectedFuelPolicy)
                {
                    UpdateIsReadOnly(value);

                    // The selection field still holds the old policy while these setters run. When
                    // the old policy is extra-at-destination, they write an extra-at-destination
                    // policy with empty values, which SetFuelPolicy below then replaces.
                    if (ExtraFuelIsReadOnly)
                    {
                        ExtraFuelAtDestination = new ASMass();
                        ExtraFuelTimeAtDestination = null;
                    }

                    FlightDataController.HasUserOverridenFuelPolicy = true;

                    m_selectedFuelPolicy = value;

                    if (value == FuelLoadPolicyType.MinimumFuelPolicy)
                    {
                        // Writes the field, not the property, so the zero deviation does not go
                        // through updateFuelPolicy; SetFuelPolicy receives it through
                        // getMassValue.
                        minimumFuelDeviation = ASMass.Create();
                        RaisePropertyChanged(() => this.MinimumRequiredDeviation);
                    }

                    // Skipped when the specification already has this type, as happens when the
                    // constructor syncs the selection to the specification's policy.
                    if (FlightSpec.FuelPolicy == null || value != FlightSpec.FuelPolicy.PolicyType)
                    {
                        FlightDataController.SetFuelPolicy(m_selectedFuelPolicy, getMassValue());
                    }

                    RaisePropertyChanged(() => this.SelectedFuelPolicy);
                }
            }
        }
        #endregion

        #region Cruise Profile
        private int m_selectedAlternateCruiseProfileIndex;

        /// <summary>
        /// -1 is stored without touching the aircraft state. Other values must be below the list
        /// count, and a change writes the chosen profile as the state's alternate cruise profile.
        /// </summary>
        public int SelectedAlternateCruiseProfileIndex { get => m_selectedAlternateCruiseProfileIndex;
            set
            {
                if (value == -1) //since we want default
                {
                    m_selectedAlternateCruiseProfileIndex = value;
                    RaisePropertyChanged(() => SelectedAlternateCruiseProfileIndex);
                    return;
                }
                
                if (value != SelectedAlternateCruiseProfileIndex && value != -1 && value < CruiseProfileItems.Count)
                {
                    m_selectedAlternateCruiseProfileIndex = value;

                    (FlightSpec.AircraftState as EAircraftState).CurrentAlternateCruiseProfile = CruiseProfileItems[m_selectedAlternateCruiseProfileIndex];

                    RaisePropertyChanged(() => SelectedAlternateCruiseProfileIndex);
                }
            }
        }

        /// <summary>
        /// True when the holding and cruise indexes were equal at their last comparison. It is
        /// recomputed in the constructor and whenever the holding index is stored, not when the
        /// cruise index changes.
        /// </summary>
        private bool DoesHoldingFuelCruiseProfileEqualCruiseProfile { get; set; }

        private bool CompareHoldingFuelCruiseProfileAndCruiseProfile()
        {
            return SelectedCruiseProfileIndex == SelectedHoldingCruiseProfileIndex;
        }

        private int m_selectedCruiseProfileIndex;


        /// <summary>
        /// -1 is also passed to the holding index. A valid changed index sets
        /// UserSelecedCruiseProfile, which stops specification events from recomputing it, and
        /// writes the profile into the aircraft state. On a PDP planning flight with an en-route
        /// alternate it also requests a PDP planning reset and a warning.
        /// </summary>
        public int SelectedCruiseProfileIndex { get => m_selectedCruiseProfileIndex;
            set
            {
                if (value == -1)
                {
                    m_selectedCruiseProfileIndex = value;
                    SelectedHoldingCruiseProfileIndex = value;
                    RaisePropertyChanged(() => SelectedCruiseProfileIndex);
                    return;
                }
                if (value != SelectedCruiseProfileIndex && value != -1 && value < CruiseProfileItems.Count)
                {
                    m_selectedCruiseProfileIndex = value;
                    FlightDataController.UserSelecedCruiseProfile = true;

                    
                    (FlightSpec.AircraftState as EAircraftState).CurrentCruiseProfile = CruiseProfileItems[m_selectedCruiseProfileIndex];

                    if (FlightSpec.IsPDPPlanningFlight && FlightSpec.PDPEnrouteAlternateAirport != null)
                    {
                        FlightSpec.NeedPDPPlanningReset = true;
                        FlightDataController.SetPDPWarning("Cruise Profile changed");
                    }

                    RaisePropertyChanged(() => SelectedCruiseProfileIndex);
                }
            }
        }

        #endregion

        #region HoldingTime
        /// <summary>
        /// Last value accepted by HoldingTimeOrPercent; the getter reads the holding specification
        /// instead.
        /// </summary>
        private String m_holdingTimeOrPercent = string.Empty;

        /// <summary>
        /// Accepts three forms: a percentage of two or three characters including %, such as "5%"
        /// or "10%"; a four-character time without %, such as "0030"; or null or empty. Anything
        /// else throws a validation exception before any state changes. A percentage or time
        /// becomes the holding specification with IsFuelManuel false and the minutes override set.
        /// An empty value clears that override and sets IsFuelManuel true.
        /// </summary>
        public string HoldingTimeOrPercent
        {
            get
            {
                return FlightSpec.HoldingFuelSpecification.HoldingSpecification;
            }

            set
            {
                var percentageIndicator = false;
                var timeIndicator = false;
                if (!String.IsNullOrEmpty(value) && value.Contains("%"))
                {
                    //Format PcContains
                    if (value.Length == 2 || value.Length == 3)
                    {
                        percentageIndicator = true;

                        try
                        {
                            //Validate PcContains
                            int.Parse(value.Replace("%", String.Empty));
                        }
                        catch
                        {
                            throw new Exception("Validation exception");
                        }
                    }
                }


                // Each two-character half only has to parse as an integer, e.g. "0130" splits into
                // "01" and "30".
                if (!String.IsNullOrEmpty(value) && !value.Contains("%") && value.Length == 4)
                {
                    // Format Indicator
                    timeIndicator = true;

                    try
                    {
                        // get values
                        string part1 = value.Substring(0, 2);
                        string part2 = value.Substring(2, 2);

                        // Validation for values
                        int.Parse(part1);
                        int.Parse(part2);
                    }
                    catch
                    {
                        throw new Exception("Validation exception");
                    }
                }


                // Throw exception or not
                if (!String.IsNullOrEmpty(value))
                {
                    if ((percentageIndicator && timeIndicator) || (percentageIndicator == false && timeIndicator == false))
                    {
                        throw new Exception("Validation exception");
                    }
                }

                m_holdingTimeOrPercent = value;

                if (timeIndicator)
                {
                    // We are dealing with a time indication
                    // Set flag
                    FlightDataController.HasUserOverriddenHoldingFuelMinuttes = true;

                    // Set the value
                    FlightSpec.HoldingFuelSpecification.HoldingSpecification = m_holdingTimeOrPercent;

                    FlightSpec.HoldingFuelSpecification.IsFuelManuel = false;

                }

                if (percentageIndicator)
                {
                    // We are dealing with a % indication
                    // Set flag
                    FlightDataController.HasUserOverriddenHoldingFuelMinuttes = true;

                    // Set the value
                    FlightSpec.HoldingFuelSpecification.HoldingSpecification = m_holdingTimeOrPercent;

                    FlightSpec.HoldingFuelSpecification.IsFuelManuel = false;
                }

                if (String.IsNullOrEmpty(m_holdingTimeOrPercent))
                {
                    // Set flag
                    FlightDataController.HasUserOverriddenHoldingFuelMinuttes = false;

                    FlightSpec.HoldingFuelSpecification.IsFuelManuel = true;
                    FlightSpec.HoldingFuelSpecification.HoldingSpecification = m_holdingTimeOrPercent;
                }

                RaisePropertyChanged(() => HoldingTimeOrPercent);
            }
        }
        #endregion

        #region Holding Cruise Profile

        private int m_selectedHoldingCruiseProfileIndex;
        /// <summary>
        /// While holding fuel is read-only, assignments keep the stored index but still raise a
        /// notification, so bindings reread the unchanged value. A valid changed index recomputes
        /// the link to the cruise index and writes the profile through SetHoldingFuelCruiseProfile.
        /// </summary>
        public int SelectedHoldingCruiseProfileIndex
        {
            get
            {
                return m_selectedHoldingCruiseProfileIndex;
            }
            set
            {
                if (value == -1)
                {
                    if (!ShouldHoldingFuelBeReadOnly)
                    {
                        m_selectedHoldingCruiseProfileIndex = value;
                        DoesHoldingFuelCruiseProfileEqualCruiseProfile = CompareHoldingFuelCruiseProfileAndCruiseProfile();
                    }

                    RaisePropertyChanged(() => SelectedHoldingCruiseProfileIndex);

                    return;
                }

                if (value != SelectedHoldingCruiseProfileIndex && value != -1 &&
                    value < CruiseProfileItems.Count)
                {
                    if (!ShouldHoldingFuelBeReadOnly)
                    {
                        m_selectedHoldingCruiseProfileIndex = value;

                        DoesHoldingFuelCruiseProfileEqualCruiseProfile = CompareHoldingFuelCruiseProfileAndCruiseProfile();

                        FlightSpec.HoldingFuelSpecification.SetHoldingFuelCruiseProfile(
                            CruiseProfileItems[m_selectedHoldingCruiseProfileIndex]);
                    }

                    RaisePropertyChanged(() => SelectedHoldingCruiseProfileIndex);
                }
            }
        }

        private readonly SelnoTix.Utility.ASUnits.ASMass.ASMass m_TaxiDeviation = ASMass.Create();


        /// <summary>
        /// Index into HoldingProfileItems. Read-only configuration keeps the stored index, yet a
        /// valid different value still writes the stored entry's fuel-flow profile to
        /// HoldingFuelType. An entry with the Both profile would not be written.
        /// </summary>
        public int SelectedHoldingProfileV2
        {
            get
            {
                return m_selectedHoldingProfile;
            }
            set
            {
                if (value == -1)
                {
                    if (!ShouldHoldingFuelBeReadOnly)
                    {
                        m_selectedHoldingProfile = value;
                        
                    }
                    RaisePropertyChanged(() => SelectedHoldingProfileV2);

                    return;
                }

                if (value != SelectedHoldingProfileV2 && value != -1 &&
                    value < HoldingProfileItems.Count)
                {
                    if (!ShouldHoldingFuelBeReadOnly)
                    {
                        m_selectedHoldingProfile = value;

                    }
                    if (HoldingProfileItems[m_selectedHoldingProfile].FuelFlowProfile !=
                        SelnoTix.Domain.Aircraft.Entity.Profiles.FuelFlowProfile.Both)
                    {
                        //implemented in EFlightProfile, not removed any default profiles.
                        var holdingFuelAircraftSpec = new EAircraftHoldingProfileV2
                        {
                            FuelFlowProfile = HoldingProfileItems[m_selectedHoldingProfile].FuelFlowProfile
                        };

                        FlightSpec.HoldingFuelSpecification.HoldingFuelType = holdingFuelAircraftSpec;
                    }
                    RaisePropertyChanged(() => SelectedHoldingProfileV2);
                }
            }
        }
        #endregion

        #region Aircraft Descriptions

        /// <summary>
        /// The short name followed by the type's model, in the form "name/tail - model"; the
        /// missing-data text when no aircraft is set.
        /// </summary>
        public string AircraftFullName
        {
            get
            {
                if (FlightSpec == null || FlightSpec.Aircraft == null)
                {
                    return FlightPlanning.Strings.FuelViewModel_MissingDataText;
                }

                var builder = new System.Text.StringBuilder();

                builder.AppendFormat("{0} - {1}", AircraftShortName, FlightSpec.Aircraft.Type != null ? FlightSpec.Aircraft.Type.Model : "");

                return builder.ToString();
            }
        }


        /// <summary>
        /// Null without an aircraft or when its type is not an EAircraftType; DescendProfiles and
        /// ClimbProfiles return empty lists in that case.
        /// </summary>
        public EAircraftType AircraftType
        {
            get
            {
                if (FlightDataController.Aircraft != null)
                {
                    return FlightDataController.Aircraft.Type as EAircraftType;
                }

                return null;
            }
        }


        #endregion

        #region Advanced fuel settings toggle

        public bool? AdvancedFuelSettingsIsVisible
        {
            get => m_AdvancedFuelSettingsIsVisible;
            
            set
            {
                // value == true maps both null and false to false. Each assignment also
                // re-announces the visibility and the toggle label.
                m_AdvancedFuelSettingsIsVisible = value == true;

                RaisePropertyChanged(() => AdvancedFuelSettingsIsVisible);
                RaisePropertyChanged(() => AdvancedFuelSettingsVisibility);
                RaisePropertyChanged(() => AdvancedFuelSettingsText);
            }
        }


        public Visibility AdvancedFuelSettingsVisibility
        {
            get
            {
                if (!m_AdvancedFuelSettingsIsVisible)
                {
                    return Visibility.Collapsed;
                }

                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Shows the advanced-settings label while the section is collapsed and the simple-settings
        /// label while it is open.
        /// </summary>
        public string AdvancedFuelSettingsText
        {
            get
            {
                if (!m_AdvancedFuelSettingsIsVisible)
                {
                    return FlightPlanning.Strings.FuelViewModel_AdvancedSettingsLabel;
                }

                return FlightPlanning.Strings.FuelViewModel_SimpleFuelSettingsLabel;
            }
        }

        #endregion

        /// <summary>
        /// Name and tail number are each cut to eight characters and joined by a slash; a
        /// ten-character name keeps its first eight. Both must be non-null.
        /// </summary>
        public string AircraftShortName
        {
            get
            {
                if (FlightSpec == null || FlightSpec.Aircraft == null)
                {
                    return FlightPlanning.Strings.FuelViewModel_MissingDataText;
                }

                var builder = new System.Text.StringBuilder();


                var acName = FlightSpec.Aircraft.Name;
                var tailNumber = FlightSpec.Aircraft.TailNumber;

                //show only first 8 char of tailnumber  
                if (acName.Length > 8)
                {
                    acName = acName.Substring(0, 8);
                }

                if (tailNumber.Length > 8)
                {
                    tailNumber = tailNumber.Substring(0, 8);
                }

                builder.AppendFormat("{0}/{1}", acName, tailNumber);

                return builder.ToString();
            }
        }

        public List<EAircraftHoldingProfileV2> HoldingProfileItems => m_holdingprofilesItems;

        /// <summary>
        /// Returns a new empty list while no aircraft is set, so nothing is cached then. Otherwise
        /// it returns the cached list, built on the first read after each reset of
        /// m_CruiseProfileItems.
        /// </summary>
        public List<IEAircraftCruiseProfile> CruiseProfileItems
        {
            get
            {
                if (FlightSpec.Aircraft == null)
                {
                    return new List<IEAircraftCruiseProfile>();
                }

                if (m_CruiseProfileItems == null)
                {
                    m_CruiseProfileItems = InitializeCruiseProfileItems();
                }

                return m_CruiseProfileItems;
            }
            
        }

        /// <summary>
        /// Builds the list from the aircraft type's cruise profiles, dropping IsExtops profiles
        /// unless the flight is a reclearance. Each of the cost-indexed and Mach-indexed families
        /// with at least two members gets an interpolated profile for every whole Index missing
        /// between its lowest and highest Index, and the list is then sorted by Index. Example:
        /// cost-indexed profiles with Index 0 and 4 add interpolated entries 1, 2 and 3.
        /// </summary>
        private List<IEAircraftCruiseProfile> InitializeCruiseProfileItems()
        {
            List<IEAircraftCruiseProfile> items;

            if (FlightSpec != null && FlightSpec.IsReclearenceFlight)
            {
                items = FlightDataController.AircraftType.CruiseProfileList.ToList();
            }
            else
            {
                items = FlightDataController.AircraftType.CruiseProfileList
                    .Where(c => !c.IsExtops).ToList();
            }
            var costindexProfiles = items.Where(c => c is EAircraftCostIndexedCruiseProfile);
            var machIndexProfiles = items.Where(c => c is EAircraftMachIndexedCruiseProfile);
            if (costindexProfiles.Count() >= 2)
            {
                var minCostIndexProfile = costindexProfiles.OrderBy(c => c.Index).First();
                var maxCostIndexProfile = costindexProfiles.OrderBy(c => c.Index).Last();
                for (int i = minCostIndexProfile.Index + 1; i < maxCostIndexProfile.Index; i++)
                {
                    // The gap check looks at every item's Index in both families, so an Index
                    // already taken by a Mach profile is not filled by a cost-index interpolation.
                    if (!items.Any(c => c.Index == i))
                    {
                        var interpolatedProfile = new EInterpolatedCostIndexProfile(minCostIndexProfile, maxCostIndexProfile, i);
                        items.Add(interpolatedProfile);
                    }
                }
                items = items.OrderBy(c => c.Index).ToList();
            }
            if (machIndexProfiles.Count() >= 2)
            {
                var minMachIndexProfile = machIndexProfiles.OrderBy(c => c.Index).First();
                var maxMachIndexProfile = machIndexProfiles.OrderBy(c => c.Index).Last();
                for (int i = minMachIndexProfile.Index + 1; i < maxMachIndexProfile.Index; i++)
                {
                    if (!items.Any(c => c.Index == i))
                    {
                        var interpolatedProfile = new EInterpolatedMachProfile(minMachIndexProfile, maxMachIndexProfile, i);
                        items.Add(interpolatedProfile);
                    }
                }
                items = items.OrderBy(c => c.Index).ToList();
            }
            // Points the cruise index field at the state's current profile. Using the setter here
            // would read CruiseProfileItems while m_CruiseProfileItems is still null and start
            // another build.
            if (FlightSpec.AircraftState != null)
            {
                var currentCruiseProfile =
                    (FlightSpec.AircraftState as EAircraftState).CurrentCruiseProfile;
                // Interpolated entries are new objects on each build, so an interpolated current
                // profile is matched by Index. A profile that is not found leaves the field
                // unchanged.
                if (currentCruiseProfile is EInterpolatedCruiseProfile)
                {
                    var existingSavedProfile =
                        items.FirstOrDefault(p => p.Index == currentCruiseProfile.Index);
                    if (existingSavedProfile != null)
                    {
                        m_selectedCruiseProfileIndex = items.IndexOf(existingSavedProfile);
                    }
                }
                else if (items.Contains(currentCruiseProfile))
                {
                    m_selectedCruiseProfileIndex = items.IndexOf(currentCruiseProfile);
                }
            }
            return items;
        }

        #region Observer Pattern

        private bool m_fuelShowErrorAsWarning;

        public bool FuelShowErrorAsWarning
        {
            get => m_fuelShowErrorAsWarning;
            
            set
            {
                if(m_fuelShowErrorAsWarning == value)
                    return;

                m_fuelShowErrorAsWarning = value;
                RaisePropertyChanged("FuelShowErrorAsWarning");
            }
        }

        public bool ClimbProfileAvailable
        {
            get => m_ClimbProfileAvailable;

            set
            {
                m_ClimbProfileAvailable = value;
                RaisePropertyChanged(() => ClimbProfileAvailable);
            }
        }

        public bool DescentProfileAvailable
        {
            get => m_DescentProfileAvailable;

            set
            {
                m_DescentProfileAvailable = value;
                RaisePropertyChanged(() => DescentProfileAvailable);
            }
        }

        private ValidationResult m_FuelValidationState;
        public ValidationResult FuelValidationState
        {
            get => m_FuelValidationState;
            set
            {
                if (m_FuelValidationState == value)
                {
                    return;
                }

                m_FuelValidationState = value;
                RaisePropertyChanged("FuelValidationState");
            }
        }

        /// <summary>
        /// Returns false exactly while the contingency child view model reports IsDirty. The
        /// not-applied message is announced whatever the answer.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            //Updating property in fuel to trigger UI change for turning on halt on not applied
            // This is done because 'UPDATE' was added to test contingency fuel 
            RaisePropertyChanged(() => ContingencyFuelChangesNotAppliedMessage);

            if (ContingencyFuelViewModel != null && ContingencyFuelViewModel.IsDirty)
                return false;

		    return true;
        }

        /// <summary>
        /// Reports an error when extra fuel is negative, or when total fuel plus ballast fuel plus
        /// a 1 kg margin is still below the minimum required. Example: total 4198 kg, no ballast
        /// and a 4200 kg minimum give 4199, an error; total 4199 gives 4200 and passes.
        /// NotValidated while there is no flight log.
        /// </summary>
        public ValidationState GetValidationState()
        {
            if (FlightLog != null )
            {
                if (FlightLog.TripPackage.FuelPackage.ExtraFuel < ASMass.Create<Kilogram>(0) || 
                    FlightLog.TripPackage.FuelPackage.TotalFuel + FlightDataController.AircraftTotalBallastFuel + ASMass.Create<Kilogram>(1) < MinimumRequiredFuel)
                {
                    return ValidationState.Error;
                }

                return ValidationState.Success;
            }

            return ValidationState.NotValidated;
        }

        /// <summary>
        /// Empty while there are no unapplied contingency changes, otherwise the child view model's
        /// message.
        /// </summary>
        public string ContingencyFuelChangesNotAppliedMessage
        {
            get
            {
                if (ContingencyFuelViewModel != null && ContingencyFuelViewModel.IsDirty)
                    return ContingencyFuelViewModel.ChangesNotAppliedMessage;

                return string.Empty;
            }
        }

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType) { }

        private RunwayAnalysisViewModel GetRunwayAnalysisViewModel()
        {
            return m_RunwayAnalysisViewModel;
        }

        public RunwayAnalysisViewModel RunwayAnalysisViewModel
        {
            get => m_RunwayAnalysisViewModel;
            
            set
            {
                if (m_RunwayAnalysisViewModel == value)
                    return;

                m_RunwayAnalysisViewModel = value;

                RaisePropertyChanged("RunwayAnalysisViewModel");
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        #endregion

        #region Observer Pattern

        /// <summary>
        /// Dispatches by event: a flight-log change refreshes masses and then clears isRefreshing,
        /// and a specification change re-syncs aircraft and policy. Any other event only runs the
        /// shared refresh below. Each call refreshes the contingency child view model, raises the
        /// listed notifications, and returns true.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            bool acceptEvent = true;

            if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent))
            {
                OnFlightLogChangedEvent();
                isRefreshing = false;
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                OnFlightSpecChangedEvent();
            }

            RaisePropertyChanged(() => ShowContingencyFuelOptions);
            RaisePropertyChanged(() => ContPercentage);
            // Called without a null check; the constructor has created the child view model.
            ContingencyFuelViewModel.RaiseAllPropertyChanged();
            ContingencyFuelViewModel.UpdateInvalidRouteWarnings();

            RaisePropertyChanged(() => CompanyFuel);
            RaisePropertyChanged(() => MinimumRequiredFuel);
            RaisePropertyChanged(() => IsStayItemsEmpty);
            RaisePropertyChanged(() => ECONCostIndex);
            RaisePropertyChanged(() => UseDefaultContingencyFuel);
            RaisePropertyChanged(() => SelectedHoldingCruiseProfileIndex);
            RaisePropertyChanged(() => HoldingTimeOrPercent);
            RaisePropertyChanged(() => SelectedHoldingProfileV2);

            RaisePropertyChanged(() => SelectedCruiseProfileIndex);
            RaisePropertyChanged(() => BallastFuelTankCapacity);

            RaisePropertyChanged(() => BallastFuel);
            RaisePropertyChanged(() => BallastFuelVisible);


            return acceptEvent;
        }

        /// <summary>
        /// Runs in this order. UpdateERAALT is called when departure, destination and route exist.
        /// Aircraft data are re-synced, fully for a new aircraft or holding-only after an upload.
        /// The cruise index is recomputed unless the user picked one. Then the standard fuel policy
        /// is restored or the specification's policy adopted, and finally the matching input is
        /// unlocked.
        /// </summary>
        private void OnFlightSpecChangedEvent()
        {
            if (FlightSpec.DepartureAirport != null && FlightSpec.DestinationAirport != null && FlightSpec.HasRoute)
            {
                FlightDataController.UpdateERAALT();
            }

            ContingencyFuelViewModel?.RaiseAllPropertyChanged();

            //User selected new Aircraft?
            if ((m_lastSelectedAircraft == null && isAircraftSelected()) || isNewAircraftSelected())
            {
                // Dropping the cache makes the next read of CruiseProfileItems rebuild the list
                // for the new aircraft, which UpdateAircraft reads right away.
                m_CruiseProfileItems = null;

                UpdateAircraft();

                var cState = FlightDataController.AircraftState;

                // Taken from the controller's current aircraft state. The ballast properties use
                // it until the next flight-log change replaces it.
                m_FuelTankList = cState.Structure.FuelTankList as EFuelTankList;
            }
            else if(FlightSpec != null)
            {
                //Last refreshed updated? AND flight spec was uploaded AND it was uploaded without route
                if (FlightSpec.WasUploadedToCrewbriefing || FlightSpec.ScheduleFlightId > 0 && FlightSpec.CrewBriefingId == 0)
                {
                    UpdateAircraft(true);
                }
            }

            //Recalculate cruise profile
            if (!FlightDataController.UserSelecedCruiseProfile)
            {
                if (FlightDataController.AircraftState != null && FlightDataController.AircraftState.CurrentCruiseProfile is EInterpolatedCruiseProfile)
                {
                    m_selectedCruiseProfileIndex = getIndexOfSavedCruiseProfile(FlightDataController.AircraftState.CurrentCruiseProfile);
                }
                else if (CruiseProfileItems.Count > 0)
                    m_selectedCruiseProfileIndex =
                        CruiseProfileItems.IndexOf(FlightDataController.AircraftState.CurrentCruiseProfile);
            }
            //end recalculation

            //FuelPolicy
            if ((!FlightSpec.WasUploadedToCrewbriefing && !FlightDataController.HasUserOverridenFuelPolicy) || // if it was never uploaded
                (FlightSpec.WasUploadedToCrewbriefing && FlightDataController.TypeOfAircraftChanged(m_lastSelectedAircraft) && !FlightDataController.HasUserOverridenFuelPolicy)) //type of ac not the same as in the past
            {
                var policy = FlightDataController.StandardFuelPolicy;

                if (policy != null)
                {
                    // isRefreshing stops each mass setter below from building a policy. Only the
                    // selection field and the mass property change, and FlightSpec.FuelPolicy is
                    // left as it is.
                    isRefreshing = true;
                    var type = FlightDataController.StandardFuelPolicy.PolicyType;
                    m_selectedFuelPolicy = type;

                    switch (type)
                    {
                        case FuelLoadPolicyType.ExtraAtDestinationPolicy:
                            ExtraFuelAtDestination = policy.Mass;
                            ExtraFuelTimeAtDestination = policy.PolicyValueTime;
                            break;
                        case FuelLoadPolicyType.LandingFuelPolicy:
                            LandingFuel = policy.Mass;
                            break;
                        case FuelLoadPolicyType.LandingMassPolicy:
                            LandingMass = policy.Mass;
                            break;
                        case FuelLoadPolicyType.ManualFuelPolicy:
                            ActualFuel = policy.Mass;
                            break;
                        case FuelLoadPolicyType.MaximumFuelPolicy:
                            MaximumFuelDeviation = policy.Mass;
                            break;
                        case FuelLoadPolicyType.MinimumFuelPolicy:
                            MinimumRequiredDeviation = policy.Mass;
                            break;
                        case FuelLoadPolicyType.TakeoffMassPolicy:
                            TakeOffMass = policy.Mass;
                            break;
                        // The company fuel policy has no dedicated input, so only the type is
                        // selected.
                        case FuelLoadPolicyType.CompanyFuelPolicy:
                            break;
                        default:
                            throw new ApplicationException("Unsupported fuel policy type detected");
                    }
                    isRefreshing = false;
                    RaisePropertyChanged(() => SelectedFuelPolicy);
                    RaisePropertyChanged(() => StandardFuelPolicy);
                }
                else
                {
                    // Without a standard policy, the minimum policy with zero deviation is
                    // selected, again without rebuilding the specification's policy.
                    m_selectedFuelPolicy = FuelLoadPolicyType.MinimumFuelPolicy;
                    minimumFuelDeviation = ASMass.Create();
                    RaisePropertyChanged(() => this.MinimumRequiredDeviation);
                    RaisePropertyChanged(() => SelectedFuelPolicy);
                    RaisePropertyChanged(() => StandardFuelPolicy);

                }
            }
            else // set the fueldeciatson based on what it was set to in flihtspec
            {
                // FlightSpec.FuelPolicy must be set on this path.
                m_selectedFuelPolicy = FlightSpec.FuelPolicy.PolicyType;
                RaisePropertyChanged(() => SelectedFuelPolicy);
            }

            // Runs for every branch, so the editable input always matches the selected policy.
            UpdateIsReadOnly(m_selectedFuelPolicy);
        }

        /// <summary>
        /// Acts only when a log exists. It copies calculated masses, refreshes contingency state
        /// and re-attaches the stay-item handler, then resyncs stay items. It moves the cruise
        /// index to the profile left in the aircraft state and reloads the tank list from a new
        /// state built from the ramp state.
        /// </summary>
        private void OnFlightLogChangedEvent()
        {
            if (FlightDataController.FlightLog != null)
            {
                refreshFlightLogDepedentMasses();

                RaisePropertyChanged(() => GainLossString);
                SetContingencyFuelByBooleanValues();
                if (FlightDataController.SelectedRoute != null)
                {
                    // Removing before adding keeps exactly one handler attached however many log
                    // changes arrive.
                    FlightDataController.SelectedRoute.StayItemsChanged -= SelectedRoute_StayItemsChanged;
                    FlightDataController.SelectedRoute.StayItemsChanged += SelectedRoute_StayItemsChanged;
                    ReinitializeStayItems();
                }

                var cState = FlightSpec.AircraftState as EAircraftState;
                // m_selectedCruiseProfileIndex must point into the list here. A mismatch, such as
                // a rebuilt interpolated profile, is resolved through
                // getIndexOfSavedCruiseProfile.
                if (CruiseProfileItems[m_selectedCruiseProfileIndex] != cState.CurrentCruiseProfile)
                {
                    m_selectedCruiseProfileIndex = getIndexOfSavedCruiseProfile(cState.CurrentCruiseProfile);
                    RaisePropertyChanged(() => SelectedCruiseProfileIndex);
                }

                RaisePropertyChanged(() => FuelRules);
                RaisePropertyChanged(() => SelectedFuelRule);

                // A new state is created from the log's ramp state and detached from the
                // transaction controller before its tank list is kept for the ballast properties.
                var currFState = EAircraftState.CreateNewAircraftState(FlightDataController.FlightLog.AircraftRampState as  EAircraftState);
                currFState.TransactionController = null;
                m_FuelTankList = currFState.Structure.FuelTankList as EFuelTankList;
            }
        }

        /// <summary>
        /// Replaces StayItems with a copy of the route's ATC stay items when one side is null and
        /// the other is not, or the counts differ. It also replaces them when counts match and some
        /// local item's CompleteRepresentation is missing from the route. Otherwise the existing
        /// collection and its objects are kept. Every item then gets the aircraft's weight unit.
        /// </summary>
        private void ReinitializeStayItems()
        {
            if ((FlightDataController.SelectedRoute.ATCStayItems != null && StayItems == null)
                || (FlightDataController.SelectedRoute.ATCStayItems == null && StayItems != null)
                || (FlightDataController.SelectedRoute.ATCStayItems != null && StayItems != null
                    && FlightDataController.SelectedRoute.ATCStayItems.Count != StayItems.Count))
            {
                StayItems = FlightDataController.SelectedRoute.ATCStayItems != null
                    ? new ObservableCollection<EStay>(FlightDataController.SelectedRoute.ATCStayItems)
                    : new ObservableCollection<EStay>();
            }
            else
            {
                if (FlightDataController.SelectedRoute.ATCStayItems != null && StayItems != null
                    && FlightDataController.SelectedRoute.ATCStayItems.Count > 0
                    && FlightDataController.SelectedRoute.ATCStayItems.Count == StayItems.Count)
                {
                    foreach (var stayItem in StayItems)
                    {
                        if (FlightDataController.SelectedRoute.ATCStayItems.Where(e =>
                        {
                            return (e.CompleteRepresentation.Equals(stayItem.CompleteRepresentation));
                        }).Count() == 0)
                        {
                            StayItems = new ObservableCollection<EStay>(FlightDataController.SelectedRoute.ATCStayItems);
                            break;
                        }
                    }
                }

            }

            if (StayItems != null)
            {
                foreach (var stay in StayItems)
                {
                    if (FlightDataController.Aircraft != null)
                    {
                        stay.DefaultUnit = FlightDataController.Aircraft.Type.WeightUnit;
                    }
                }
            }
            
        }

        /// <summary>
        /// Handles an edit to one stay item. A duration change warns when the stay is longer than
        /// the trip time to destination, e.g. 3 h against a 2 h trip. It clears the warning
        /// otherwise, or when the duration or times are missing. An information change appends or
        /// removes the item's field in ATCOtherInfoItem18.
        /// </summary>
        void SelectedRoute_StayItemsChanged(object sender, EStayChangedEventArgs e)
        {
            if (e.PropertyChanged.Equals("Duration", StringComparison.InvariantCultureIgnoreCase))
            {
                if (FlightDataController.FlightLog != null && FlightDataController.FlightLog.TripPackage != null)
                {
                    if (FlightDataController.FlightLog.TripPackage.TimePackage != null &&
                        FlightDataController.FlightLog.TripPackage.TimePackage.DestinationTime != null)
                    {
                        var tripTime = FlightDataController.FlightLog.TripPackage.TimePackage.DestinationTime
                            .AsTimeSpan();


                        if (e.ItemChanged.Duration != null)
                        {
                            if (e.ItemChanged.Duration.Value.TotalSeconds > tripTime.TotalSeconds)
                            {
                                e.ItemChanged.ShouldDisplayWarning = true;
                            }
                            else
                            {
                                e.ItemChanged.ShouldDisplayWarning = false;
                            }
                        }
                        else
                        {
                            e.ItemChanged.ShouldDisplayWarning = false;
                        }


                    }
                    else
                    {
                        e.ItemChanged.ShouldDisplayWarning = false;
                    }
                }
                else
                {
                    e.ItemChanged.ShouldDisplayWarning = false;
                }
            }

            if (e.PropertyChanged.Equals("Information", StringComparison.InvariantCultureIgnoreCase))
            {
                if (!string.IsNullOrWhiteSpace(e.ItemChanged.GetFullSTAYItem18Code()))
                {
                    FlightSpec.ATCOtherInfoItem18.Append(e.ItemChanged.GetFullSTAYItem18Code(), true, true);
                }
                else
                {
                    FlightSpec.ATCOtherInfoItem18.RemoveField(e.ItemChanged.GetSTAYItem18Field());
                }
            }

            // Recalculation follows a change to any property, not only duration or information, as
            // long as the item is valid.
            if (e.ItemChanged.IsValid())
            {
                FlightDataController.ForceRecalculation();
            }
        }

        public void OnCompleted() { }

        public void OnError(Exception error) { }

        public void OnNext(Tuple<IEvent, ISubject> value) { }

        #endregion //Observer Pattern

        #region UserProperty

        protected global::ASInterfaces.UserInterfaces.IUser User => FlightDataController.User;

        #endregion

        #region EAircraftHoldingProfileV2

        public EAircraftHoldingProfileV2 EAircraftHoldingProfileV2 { get; set; }


        #endregion //EAircraftHoldingProfileV2

        #region Stay Items

        private ObservableCollection<EStay> stayItems;

        /// <summary>
        /// Notifies on every assignment; IsStayItemsEmpty is re-announced by Update, not here.
        /// </summary>
        public ObservableCollection<EStay> StayItems
        {
            get
            {
                return this.stayItems;
            }
            set
            {
                this.stayItems = value;
                this.RaisePropertyChanged(() => StayItems);
            }
        }

        /// <summary>
        /// A null collection counts as not empty; only a loaded collection with zero items is
        /// empty.
        /// </summary>
        public bool IsStayItemsEmpty
        {
            get
            {
                if (this.StayItems == null) return false;
                return this.StayItems.Count == 0;
            }
        }
        /// <summary>
        /// Requires the contingency child view model; true when neither ERA nor RCF is enabled
        /// there.
        /// </summary>
        public bool IsOnlyDefaultContingencyFuelAvailable
        {
            get
            {
               return !ContingencyFuelViewModel.IsERAEnabled && !ContingencyFuelViewModel.IsRCFEnabled;
            }
        }

        #endregion //Stay Items


		#region IDisposable support

		/// <summary>
		/// Also disposes the controller handed to the constructor. The controller event
		/// subscription itself is removed in OnClose, not here.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_FlightDataController != null && m_FlightDataController.SelectedRoute != null)
				{
					m_FlightDataController.SelectedRoute.StayItemsChanged -= SelectedRoute_StayItemsChanged;
				}
				m_FlightDataController?.Dispose();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion
	}
}
