/*
 * Exposes flight-level choice, flight number and callsign, route distances and times, and the load
 * entry to the view, mostly by forwarding to FlightDataController and raising change
 * notifications. Private predicates answer whether a flight level may be set and which source
 * should set it. They look at the level's latest source, the route and the optimisation flag.
 * GetOrderedFlightLevels prices each optimised level before it is shown. The LoadValue setter
 * reads the typed number according to the selected load type and clamps it against the zero fuel
 * mass limit and dry operating mass. UseMaxCargo and SelectedLoadType both write their values
 * through that setter.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using CErrorController;
using ConfigurationUtilities;
using GalaSoft.MvvmLight.Threading;

using ASConfiguration;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Controller;
using SelnoTix.Controller.DataController;
using SelnoTix.Utility.ASUnits.Currency;
using CommonServiceLocator;
using SelnoTix.Utility.WelnoRex;
using System.Windows.Threading;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver, IGuideEnabledViewModel
    {
        public int FlightlevelDAlt
        {
            get
            {
                return FlightDataController.FlightSpec.FlightlevelDAlt;
            }
            set
            {
                // The spec is written and notified only on a real change, and the write is tagged
                // with the FlightPlanningView source so later predicates can tell it was a user
                // entry.
                if (FlightDataController.FlightSpec.FlightlevelDAlt != value)
                {
                    FlightDataController.FlightSpec.SetFlightLevelDAlt(value, EFlightLevelSource.FlightPlanningView);
                    RaisePropertyChanged(() => FlightlevelDAlt);
                }
            }
        }

        public int CBFlightlevel
        {
            get
            {
                return _cbFlightLevel;
            }
            set
            {
                // MvvmLight Set notifies only when the value differs. A positive value here makes
                // FlightLevelShouldBeSetBy_AlreadyFiledData return false.
                Set(() => CBFlightlevel, ref _cbFlightLevel, value);
            }
        }

        /// <summary>
        /// True only when the flight log, aircraft, departure and destination airports are all
        /// present. Any one null gives false.
        /// </summary>
        private bool FlightLevelCanBeSet()
        {
            if (FlightDataController.FlightLog == null)
            {
                return false;
            }

            if (FlightDataController.Aircraft == null)
            {
                return false;
            }

            if (FlightDataController.DepartureAirport == null)
            {
                return false;
            }

            if (FlightDataController.DestinationAirport == null)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// True only when the uploaded flight level is shown, the latest source is AlreadyFiled,
        /// and CBFlightlevel is zero or negative.
        /// </summary>
        private bool FlightLevelShouldBeSetBy_AlreadyFiledData()
        {
            if (ShowUploadedToCrewbriefingFlightlevel == false)
            {
                return false;
            }

            if (FlightDataController.FlightSpec.LatestFlightLevelSource != EFlightLevelSource.AlreadyFiled)
            {
                return false;
            }

            if (CBFlightlevel > 0)
            {
                return false;
            }

            return true;
        }

        private bool FlightLevelShouldBeSetBy_OptimalRestrictedByCompanyRouteRestrictions()
        {
            // If FlightRoute is null, the lifted comparison null == false is false, so this early
            // return is skipped and the route source check below rejects the case instead.
            if (FlightDataController.FlightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization == false &&
                FlightDataController?.FlightSpec?.FlightRoute?.ATCRoute.Split(' ').FirstOrDefault()?.Contains("F999") == false)
            {
                return false;
            }
            if (FlightDataController?.FlightSpec?.FlightRoute?.RouteSource != ERouteSource.CompanyRouteSource)
            {
                return false;
            }
            // Both limits must be above -1. If either is null through the ?. chain, the lifted
            // comparison is false and the method returns false.
            if (FlightDataController?.FlightSpec?.FlightRoute?.MinimumFlightLevel > -1 &&
                FlightDataController?.FlightSpec?.FlightRoute?.MaximumFlightLevel > -1) 
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Traces: optimisation on and "F999" in neither the first token nor the whole route gives
        /// false. Optimisation on with "F999" anywhere in the route gives true. Optimisation off
        /// gives true only when the first space-separated token contains "F999".
        /// </summary>
        private bool FlightLevelShouldBeSetBy_ForcedOptimal()
        {
            if (FlightDataController.FlightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization &&
                FlightDataController?.FlightSpec?.FlightRoute?.ATCRoute.Split(' ').FirstOrDefault()?.Contains("F999") == false &&
                FlightDataController?.FlightSpec?.FlightRoute?.ATCRoute.Contains("F999") == false)
            {
                return false;
            }
            
            if (FlightDataController.FlightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization)
            {
                return true;
            }

            if (FlightDataController?.FlightSpec?.FlightRoute?.ATCRoute.Split(' ').FirstOrDefault()?.Contains("F999") == true)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Each guard returns false. The range checks come last, so a warning is sent only when the
        /// route's level would otherwise have been applied.
        /// </summary>
        private bool FlightLevelShouldBeSetBy_RouteSelected()
        {
            if (SelectedRoute == null)
            {
                return false;
            }
            if(FlightDataController?.FlightSpec?.Flightlevel == null)
            {
                return false;
            }
            if (SelectedOptFL.FlightLevel == SelectedRoute.FlightLevel)
            {
                return false;
            }
            if (FlightDataController.FlightSpec.LatestFlightLevelSource != EFlightLevelSource.SelectedRoute)
            {
                return false;
            }

            // The general range check runs before the aircraft-specific one. Either failure sends
            // a warning carrying the route's level and the spec's UniqueId.
            if (EFlightSpecification.IsFlightlevelOutOfRange(SelectedRoute.FlightLevel))
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                $"{Strings.FlightgViewModel_RouteSetFlightLevelNotPossible} {SelectedRoute.FlightLevel}", FlightDataController?.FlightSpec?.UniqueId);
                return false;
            }

            if (EFlightSpecification.IsFlightlevelOutOfACRange(SelectedRoute.FlightLevel, FlightDataController.FlightSpec.AircraftState))
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, 
                $"{Strings.FlightgViewModel_RouteSetFlightLevelNotPossible} {SelectedRoute.FlightLevel}", FlightDataController?.FlightSpec?.UniqueId);
                return false;
            }

            return true;
        }

        private bool FlightLevelShouldBeSetBy_UserChange()
        {
            // A reclearance flight returns true before every other guard, including both range
            // checks.
            if (FlightDataController?.FlightSpec?.IsReclearenceFlight == true)
            {
                return true;
            }

            if (SelectedRoute == null)
            {
                return false;
            }

            if (FlightDataController?.FlightSpec?.Flightlevel == null)
            {
                return false;
            }

            if (FlightDataController.FlightSpec.LatestFlightLevelSource != EFlightLevelSource.FlightPlanningView)
            {
                return false;
            }

            // Unlike the route case, the level checked here is the controller's current
            // Flightlevel, and the latest source must be FlightPlanningView.
            if (EFlightSpecification.IsFlightlevelOutOfRange(FlightDataController.Flightlevel))
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                $"{Strings.FlightgViewModel_ManuallySetFlightLevelNotPossible} {FlightDataController.Flightlevel}", FlightDataController?.FlightSpec?.UniqueId);
                return false;
            }

            if (EFlightSpecification.IsFlightlevelOutOfACRange(FlightDataController.Flightlevel, FlightDataController.FlightSpec.AircraftState))
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                $"{Strings.FlightgViewModel_ManuallySetFlightLevelNotPossible} {FlightDataController.Flightlevel}", FlightDataController?.FlightSpec?.UniqueId);
                return false;
            }

            return true;
        }

        /// <summary>
        /// True only while the selected entry's level is 0.
        /// </summary>
        private bool FlightLevelShouldBeSetBy_Default()
        {
            if (SelectedOptFL.FlightLevel != 0)
            {
                return false;
            }

            return true;
        }

        private IOrderedEnumerable<OptFlightlevel> GetOrderedFlightLevels()
        {
            // OrderByDescending is lazy. The loops below enumerate the items and change them, and
            // each later enumeration of the returned sequence sorts again.
            IOrderedEnumerable<OptFlightlevel> optFlightlevel = FlightDataController.FlightLog.FlightLevelOptimizationData.MainData.AllItems.Values.OrderByDescending(f => f.FlightLevel);

            if (optFlightlevel != null)
            {
                ICurrencyUnit currencyUnit = FlightDataController.FlightSpec.DefaultCurrencyUnit;

                if (!ConfigurationHelper.GetConfiguration(FlightDataController.FlightSpec.User).FuelPrices.ShouldUseGlobalFuelPriceForRouteCompareBool)
                { //if costs for all FL change
                  // Aircraft OperationalCost is divided by 60 to get a cost per minute. For
                  // example 3000 becomes 50 per minute.
                  ASMoney operationalCost = ASMoney.Create(currencyUnit, FlightDataController.FlightSpec.Aircraft.OperationalCost / 60d);
                  ASMoney fuelCost = FlightDataController.FlightSpec.FuelCostPerGallon;

                    //if departure airport has a fuel price
                    if (FlightDataController.FlightSpec.DepartureFuelPrice > 0d)
                    {
                        // A positive departure price replaces the default per-gallon cost after
                        // division by 100. For example 500 becomes 5.
                        fuelCost = ASMoney.Create(currencyUnit, FlightDataController.FlightSpec.DepartureFuelPrice / 100d);
                    }

                    // Dividing the per-gallon price by the density in pounds per US gallon gives a
                    // price per pound. For example 5 / 6.7 is about 0.746.
                    ASMoney fuelDensity = fuelCost / EApplication.GenericInstance.ApplicationSettings.JetFuelDensityLbsPerUsGallon;
                    foreach (OptFlightlevel opt in optFlightlevel)
                    {
                        // Cost is time cost plus fuel cost. With 50 per minute over 60 minutes and
                        // 10000 lb at 0.746, the total is 3000 + 7460 = 10460.
                        opt.Cost = operationalCost * opt.Time.TotalMinutes + fuelDensity * opt.Fuel.In(new SelnoTix.Utility.ASUnits.ASMass.Pound(), 4);
                        opt.CostCurrencyUnit = currencyUnit;
                        opt.CostValue = opt.Cost.In(currencyUnit, 0);
                    }
                    // Called only after every entry has its new cost, so the differential values
                    // are based on the updated costs.
                    FlightDataController.FlightLog.FlightLevelOptimizationData.MainData.SetDifferentialCostProperty();
                }
                else
                {
                    // With the global fuel price in use, the costs stay as they were and only the
                    // currency unit is updated.
                    foreach (OptFlightlevel opt in optFlightlevel)
                    {
                        //currency also changed if for all routes in planning one fuel amount for all routes is asumed
                        opt.CostCurrencyUnit = currencyUnit;
                    }
                }
            }

            return optFlightlevel;
        }

        private void RefreshFlightLevels()
        {
            // BeginInvoke queues InitializeFlightLevel on the UI dispatcher and returns at once,
            // so callers on other threads do not run the initialisation themselves.
            DispatcherHelper.UIDispatcher.BeginInvoke(new Action(InitializeFlightLevel));
        }


        /// <summary>
        /// Falls back to the current selection, which may be null. The lowest valid cost entry is
        /// used only when a flight log exists and holds at least one item. The &amp;&amp; stops a
        /// null log from being read.
        /// </summary>
        private OptFlightlevel SuggestInitFL()
        {
            OptFlightlevel suggestedEntry = SelectedOptFL;
            if ((FlightDataController.FlightLog != null) && (FlightDataController.FlightLog.FlightLevelOptimizationData.MainData.AllItems.Count > 0))
            {
                suggestedEntry = FlightDataController.FlightLog.FlightLevelOptimizationData.MainData.GetValidLowestCostEntry();
            }
            return suggestedEntry;
        }

        /// <summary>
        /// Sets every entry's WeightUnit to the aircraft type's weight unit. Does nothing when no
        /// list has been assigned.
        /// </summary>
        void UpdateFuelMassUnit()
        {
            if (m_OptFlightLevels == null) return;

            foreach (OptFlightlevel Opt in m_OptFlightLevels)
            {
                Opt.WeightUnit = Aircraft.Type.WeightUnit;
            }
        }

        public ObservableCollection<OptFlightlevel> OptFlightLevels
        {
            get
            {
                // The units are refreshed on each read, so a list assigned through the setter gets
                // the current aircraft unit when it is next bound.
                UpdateFuelMassUnit();

                return m_OptFlightLevels;
            }
            set
            {
                m_OptFlightLevels = value;
                RaisePropertyChanged(() => OptFlightLevels);
            }
        }


		/// <summary>
		/// Skips the validation done by the public setter and lets the caller choose the source
		/// tag. Assigning the same instance again changes nothing and raises no notification.
		/// </summary>
		private void SetSelectedOptFL(OptFlightlevel value,EFlightLevelSource source)
		{
			if (m_SelectedOptFL == value)
				return;

			m_SelectedOptFL = value;
            FlightDataController.FlightSpec.SetFlightLevel(m_SelectedOptFL.FlightLevel, source);
            RaisePropertyChanged(() => SelectedOptFL);
		}

        public OptFlightlevel SelectedOptFL
        {
            get
            {
                return m_SelectedOptFL;
            }
            // Each guard returns without notifying, so a rejected value leaves the old selection.
            // There is no equality check here, so assigning the same entry sets the level and
            // notifies again.
            set
            {
                if (DepartureAirport == null)
                    return;
                if (DestinationAirport == null)
                    return;
                if (FlightDataController.FlightSpec == null)
                    return;
                if (value == null)
                    return;
                if (FlightDataController.FlightSpec.IsValidFlightLevel(value.FlightLevel) == false)
                    return;
                // mel
                if (FlightDataController.ValidateMelFlightLevel(value.FlightLevel) == false)
                    return;

                m_SelectedOptFL = value;
                FlightDataController.FlightSpec.SetFlightLevel(m_SelectedOptFL.FlightLevel, EFlightLevelSource.FlightPlanningView);
                RaisePropertyChanged(() => SelectedOptFL);
            }
        }



        public bool FLSelectorIsEnabled
        {
            get
            {
                return m_FLSelectorIsEnabled;
            }
            set
            {
                m_FLSelectorIsEnabled = value;
                // Notifies on every assignment, even when the value is unchanged.
                RaisePropertyChanged(() => FLSelectorIsEnabled);
            }
        }

        public string FLTNumber
        {
            get
            {
                return FlightDataController.FLTNumber;
            }
            set
            {
                // ATCCallsign and the combined text are read from the controller, so they are
                // notified too and their bindings read them again after the flight number changes.
                FlightDataController.FLTNumber = value;
                RaisePropertyChanged(() => FLTNumber);
                RaisePropertyChanged(() => ATCCallsign);
                RaisePropertyChanged(() => FLTNumberAndATCCallsign);

            }
        }

        public string ATCCallsign
        {
            get
            {
                return FlightDataController.ATCCallsign;
            }
        }

        /// <summary>
        /// An empty flight number is returned unchanged. An empty or identical callsign yields the
        /// flight number alone. Otherwise both are shown, for example "AB123" and "XYZ45" give
        /// "AB123 (XYZ45)".
        /// </summary>
        public string FLTNumberAndATCCallsign
        {
            get
            {
                string fltNo = FLTNumber;
                string atcCallsign = ATCCallsign;

                if (string.IsNullOrEmpty(fltNo))
                {
                    return fltNo;
                }

                if (string.IsNullOrEmpty(atcCallsign))
                {
                    return fltNo;
                }

                if (fltNo == atcCallsign)
                {
                    return fltNo;
                }

                return $"{fltNo} ({atcCallsign})";
            }
        }

        public string CommercialFlightNumber
        {
            get
            {
                return FlightDataController.CommercialFlightNumber;
            }
            set
            {
                FlightDataController.CommercialFlightNumber = value;
                RaisePropertyChanged(() => CommercialFlightNumber);
            }
        }

        public Visibility CommercialFlightNoVisible
        {
            get
            {
                // Visible only when a controller exists and the CommercialFlightNoVisible feature
                // flag is true.
                if (FlightDataController != null)
                    if (ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.CommercialFlightNoVisibleBool == true)
                        return Visibility.Visible;
                return Visibility.Collapsed;
            }
        }

        public bool CommercialFlightNoIsReadOnly
        {
            get
            {
                // Read-only unless a controller exists and the CommercialFlightNoEditable feature
                // flag is true.
                if (FlightDataController != null)
                    if (ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.CommercialFlightNoEditableBool == true)
                        return false;
                return true;
            }
        }

        /// <summary>
        /// Distances pass through formatDistance, while times are returned as the controller holds
        /// them.
        /// </summary>
        public ASLength RouteDistance { get { return formatDistance(FlightDataController.RouteDistance); } }
        public TimeSpan RouteTime { get { return FlightDataController.RouteTime; } }
        public ASLength ALT1RouteDistance { get { return formatDistance(FlightDataController.ALT1RouteDistance); } }
        public TimeSpan ALT1RouteTime { get { return FlightDataController.ALT1RouteTime; } }
        public ASLength ALT2RouteDistance { get { return formatDistance(FlightDataController.ALT2RouteDistance); } }
        public TimeSpan ALT2RouteTime { get { return FlightDataController.ALT2RouteTime; } }
        public ASLength DALTRouteDistance { get { return formatDistance(FlightDataController.DALTRouteDistance); } }
        public TimeSpan DALTRouteTime { get { return FlightDataController.DALTRouteTime; } }

        public int TotalPax
        {
            get { return FlightDataController.TotalPax; }
            set
            {
                // Only a real change is applied. A MassAndBalance performance entry is started
                // before the controller is updated, and LoadValue is notified as well.
                if (FlightDataController.TotalPax != value)
                {
                    PerformanceReportLogger.Start(FlightDataController.FlightSpec.Gufi, PerformanceActionType.MassAndBalance, string.Format($"Perform a change of total pax from FlightData view - {value}"), "");
                    FlightDataController.TotalPax = value;
                    RaisePropertyChanged(() => TotalPax);
                    RaisePropertyChanged(() => LoadValue);
                }
            }
        }

        public double LoadValue
        {
            get
            {
                // The getter reads the local mass field, not the controller, and expresses it in
                // the aircraft's mass unit.
                return m_LoadValue.In(getACMassUnit(), 0);
            }
            set
            {
                ASMass tmpLoadValue = ASMass.Create(value, getACMassUnit());
                // Each branch reads the number in its own way. A type id outside the three cases
                // leaves everything unchanged.
                switch (FlightDataController.FlightSpec.SelectedLoadType.TypeId)
                {
                    case (int)ELoadTypes.CargoType:
                        if (FlightDataController.TotalLoad != tmpLoadValue)
                        {
                            m_LoadValue = tmpLoadValue;
                            FlightDataController.TotalLoad = tmpLoadValue;
                            RaisePropertyChanged(() => LoadValue);
                        }

                        break;
                        
                    case (int)ELoadTypes.PayloadType:
                        //min ZFM > DOW
                        double maxAssumablePayload = AircraftZeroFuelMassLimit.In(getACMassUnit(), -1) - DryOperatingMass.In(getACMassUnit(), -1);
                        if (value >= maxAssumablePayload)
                        {
                            value = maxAssumablePayload;
                        }

                        tmpLoadValue = ASMass.Create(value, getACMassUnit());

                        // The comparison is with the controller's TotalLoad, so an entry equal to
                        // the current load is neither stored nor notified.
                        if (FlightDataController.TotalLoad != tmpLoadValue)
                        {
                            m_LoadValue = tmpLoadValue;
                            FlightDataController.TotalLoad = tmpLoadValue;
                            RaisePropertyChanged(() => LoadValue);
                        }

                        break;

                    // An entry above the limit is lowered to it. Payload is the entry minus dry
                    // operating mass. With limit 60000 and DOW 42000, 65000 gives 60000 and a
                    // payload of 18000.
                    case (int)ELoadTypes.ZeroFuelMassType:
                        //min ZFM > DOW
                        if (value > AircraftZeroFuelMassLimit.In(getACMassUnit(), -1))
                        {
                            value = AircraftZeroFuelMassLimit.In(getACMassUnit(), -1);
                        }

                        double ZFMLimit = AircraftZeroFuelMassLimit.In(getACMassUnit(), -1);
                        double DOWLimit = DryOperatingMass.In(getACMassUnit(), -1);

                        double tmpPL = value - DOWLimit;

                        // A ZFM below dry operating mass becomes DOW with zero payload. For
                        // example 40000 gives a ZFM of 42000 and a payload of 0.
                        if (tmpPL < 0)
                        {
                            tmpPL = 0;
                            value = DOWLimit;
                        }
                        else if (tmpPL > ZFMLimit)
                        {
                            tmpPL = ZFMLimit - DOWLimit;
                        }

                        // This branch always writes both controller values and notifies, even when
                        // nothing changed.
                        m_LoadValue = ASMass.Create(value, getACMassUnit());
                        FlightDataController.SelectedZeroFuelMass = m_LoadValue;
                        FlightDataController.TotalLoad = ASMass.Create(tmpPL, getACMassUnit());
                        RaisePropertyChanged(() => LoadValue);

                        break;
                }

                
            }
        }


        public bool UseMaxCargo
        {
            get
            {
                return FlightDataController.FlightSpec.ShouldCarryMaxCargo;
            }
            set
            {
                // The flag is stored before the load type is checked, so it is kept even for types
                // that leave the load untouched here.
                FlightDataController.FlightSpec.ShouldCarryMaxCargo = value;

                ELoadTypes loadType = (ELoadTypes) FlightDataController.FlightSpec.SelectedLoadType.TypeId;

                if (value == true)
                {
                    switch (loadType)
                    {
                        case ELoadTypes.CargoType:

                            break;

                        case ELoadTypes.PayloadType:
                            // These assignments go through the LoadValue setter, so the payload
                            // and ZFM clamps there still apply.
                            LoadValue = (AircraftZeroFuelMassLimit.In(getACMassUnit(), 0) - DryOperatingMass.In(getACMassUnit(), 0));
                            break;

                        case ELoadTypes.ZeroFuelMassType:
                            LoadValue = (AircraftZeroFuelMassLimit.In(getACMassUnit(), 0));
                            break;
                    }
                }
                else
                {
                    // Turning the flag off restores the remembered cargo mass only for the cargo
                    // type. It writes the field and controller directly, bypassing the LoadValue
                    // setter.
                    if (loadType.Equals(ELoadTypes.CargoType))
                    {
                        m_LoadValue = m_LastMaxCargo;
                        FlightDataController.TotalLoad = m_LastMaxCargo;
                    }
                }

                RaisePropertyChanged(() => UseMaxCargo);
                RaisePropertyChanged(() => HasCargoCompartments);
                RaisePropertyChanged(() => HasLoadCompartments);
                RaisePropertyChanged(() => UseCargoLoadType);
            }
        }



        public ObservableCollection<IELoadType> LoadOptions { get; set; }

        private void InitializeLoadOptionSelector()
        {
            // The options are always cargo, payload and zero fuel mass, in that order.
            LoadOptions = new ObservableCollection<IELoadType>
            {
                new ECargoType(),
                new EPayloadType(),
                new EZeroFuelMassType()
            };
        }

        /// <summary>
        /// With no Flight, the getter returns null and the setter does nothing.
        /// </summary>
        public IELoadType SelectedLoadType
        {
            get
            {
                if (Flight == null)
                {
                    return null;
                }

                return Flight.SelectedLoadType;
            }
            set
            {
                if (Flight == null)
                {
                    return;
                }

                // The pax count is dropped to 0 before the type switch and restored after it, each
                // time through the TotalPax setter. With a nonzero count, the controller sees both
                // changes and a performance entry starts for each. With 0 pax, neither assignment
                // does anything.
                int pax = TotalPax;
                TotalPax = 0;

                Flight.SelectedLoadType = value;

                TotalPax = pax;

                // LoadValue 0 is read under the new type. For zero fuel mass it becomes DOW with
                // zero payload. For cargo, the following UseMaxCargo = false then replaces it with
                // the remembered maximum cargo.
                LoadValue = 0;
                UseMaxCargo = false;

                RaisePropertyChanged(() => SelectedLoadType);
                RaisePropertyChanged(() => SelectedLoadTypeName);
                RaisePropertyChanged(() => TotalPax);
            }
        }

        public string SelectedLoadTypeName { get { return SelectedLoadType.Name; } }


        public bool ShowCrewPopup {
            get { return _showCrewPopup; }
            set
            {
                // Notifies on every assignment, even when the value is unchanged.
                _showCrewPopup = value;
                RaisePropertyChanged(() => ShowCrewPopup);
            }
        }

        public ICrewMember PIC {
            get { return FlightDataController.PIC; }
            set
            {
                // The crew member is forwarded to the controller and the view is then notified.
                FlightDataController.PIC = value;
                RaisePropertyChanged(() => PIC);
            }
        }
    }
}
