/*
 * Lets the user pick one of three contingency-fuel modes (reduced, en-route alternate or default)
 * and keeps a lazily created child view model for each, so only the selected mode's child is set
 * up while the others are cleared. Changing FuelContingencyType, or
 * SetContingencyFuelByBooleanValues deriving it from the flight specification flags, runs
 * InitializeContingencyFuelTypes, which prepares the matching child, clears temporary map items
 * and refreshes every bound property. ApplyCommand forwards to the selected child and marks the
 * default ERA setting as user-overridden, which stops later flag-based resets. Dirty and
 * can-execute checks first compare the selection with the specification flags, then defer to the
 * child. The flight data controller, flight log, specification and user all come through the
 * shared fuel view model.
 */
using System;
using System.Diagnostics.Contracts;
using System.Linq;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.Enums;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.FlightPlanning.ViewModel.ContingencyFuel
{
    public class ContingencyFuelViewModel : ASViewModelBase
    {
        /// <summary>
        /// Source of the controller, flight log and specification, and through the specification of
        /// the user; the accessors at the end of the class use null propagation, so all of them
        /// yield null when this is null.
        /// </summary>
        private readonly FuelViewModel _fuelViewModel;
        /// <summary>
        /// Backing field. SetContingencyFuelByBooleanValues writes it directly so that the
        /// user-override flag is not set, which the property setter would do.
        /// </summary>
        private EFuelContingencyType _fuelContingencyType;

        public ContingencyFuelViewModel(FuelViewModel fuelViewModel)
        {
            _fuelViewModel = fuelViewModel;

            try
            {
                // Relies on _fuelViewModel being assigned first, because User is reached through
                // it. The value is read once here and later passed to both airport-list queries in
                // the availability checks.
                ShouldIncludeBelowMinReqRwyLengthAirportsInList = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.AirportBelowMinReqRwyLengthVisibleBool;
            }
            catch (Exception e)
            {
                // The exception is printed and then rethrown, so a configuration failure still
                // aborts construction.
                Console.WriteLine(e);
                throw;
            }

            // The can-execute state is re-queried only when RaiseAllPropertyChanged calls
            // RaiseCanExecuteChanged.
            ApplyCommand = new RelayCommand(ApplyContingencyFuel, ApplyContingencyFuel_CanExecute);

            // The selected type and the availability properties are refreshed when a calculation
            // starts; everything is refreshed again when it ends, once results exist.
            FlightDataController.CalculationStarted += (o, e) =>
            {
                RaisePropertyChanged(() => FuelContingencyType);
                RaisePropertyChanged(() => IsRCFAvailable);
                RaisePropertyChanged(() => IsERAAvailable);
                RaisePropertyChanged(() => IsContingencyFuelTypeChangeAvailable);
            };

            FlightDataController.CalculationEnded += (o, e) =>
            {
                // Refreshes everything, including IsDirty, the message and the Apply command
                // state, against the new calculation result.
                RaiseAllPropertyChanged();
            };
        }

        public Boolean ShouldIncludeBelowMinReqRwyLengthAirportsInList { get; private set; }

        /// <summary>
        /// Creates the ERA child only once and subscribes to ValuesChanged only at creation, so
        /// repeated mode switches do not stack handlers. Its values are reloaded on every call.
        /// </summary>
        private void InitializeEnrouteAlternateContingencyFuelViewModel()
        {
            if (EnrouteAlternateContingencyFuelViewModel == null)
            {
                EnrouteAlternateContingencyFuelViewModel = new EnrouteAlternateContingencyFuelViewModel(_fuelViewModel, false);

                EnrouteAlternateContingencyFuelViewModel.ValuesChanged += EnrouteAlternateContingencyFuelViewModel_ValuesChanged;
            }

            EnrouteAlternateContingencyFuelViewModel.InitializeValues();

            RaisePropertyChanged(() => EnrouteAlternateContingencyFuelViewModel);
        }

        /// <summary>
        /// Unlike the ERA variant, this does not load values itself;
        /// InitializeRCFContingencyFuelType calls InitializeValues right after it.
        /// </summary>
        private void InitializeReducedContingencyFuelViewModel()
        {
            if (ReducedContingencyFuelViewModel == null)
            {
                ReducedContingencyFuelViewModel = new ReducedContingencyFuelViewModel(_fuelViewModel);

                ReducedContingencyFuelViewModel.ValuesChanged += ReducedContingencyFuelViewModel_ValuesChanged;
            }

            RaisePropertyChanged(() => ReducedContingencyFuelViewModel);
        }

        /// <summary>
        /// Any edit in the ERA child re-raises all properties here, so IsDirty, the message and the
        /// Apply button follow the child's state.
        /// </summary>
        private void EnrouteAlternateContingencyFuelViewModel_ValuesChanged(object sender, EventArgs e)
        {
            RaiseAllPropertyChanged();
        }

        /// <summary>
        /// Same refresh for edits in the reduced-contingency child.
        /// </summary>
        private void ReducedContingencyFuelViewModel_ValuesChanged(object sender, EventArgs e)
        {
            RaiseAllPropertyChanged();
        }

        /// <summary>
        /// The default child is created once and gets no ValuesChanged subscription, because it has
        /// no editable values.
        /// </summary>
        private void InitializeDefaultContingencyFuelViewModel()
        {
            if (DefaultContingencyFuelViewModel == null)
            {
                DefaultContingencyFuelViewModel = new DefaultContingencyFuelViewModel(_fuelViewModel);
            }

            RaisePropertyChanged(() => DefaultContingencyFuelViewModel);
        }

        /// <summary>
        /// The override flag is set before applying, so later SetContingencyFuelByBooleanValues
        /// calls return early and keep the user's choice. If the selected child was never created,
        /// the null-conditional call skips it and only the flag changes.
        /// </summary>
        private void ApplyContingencyFuel()
        {
            FlightDataController.HasUserOverridenDefaultERASetting = true;

            if (FuelContingencyType == EFuelContingencyType.RCF)
            {
                ReducedContingencyFuelViewModel?.ApplyContingencyFuel();
            }

            if (FuelContingencyType == EFuelContingencyType.ERA)
            {
                EnrouteAlternateContingencyFuelViewModel?.ApplyContingencyFuel();
            }

            if (FuelContingencyType == EFuelContingencyType.DefaultContingency)
            {
                DefaultContingencyFuelViewModel?.ApplyContingencyFuel();
            }
        }

        private Boolean ApplyContingencyFuel_CanExecute()
        {
            return HaveAnyValuesChanged();
        }

        /// <summary>
        /// Returns true when the selected mode disagrees with what the flight specification
        /// currently records, without consulting the child. For example, with RCF selected and
        /// IsReducedContingencyFuel false, the result is true. When the mode matches, the child
        /// decides. In default mode with neither flag set the result is false, because the default
        /// mode has nothing to apply.
        /// </summary>
        private Boolean HaveAnyValuesChanged()
        {
            if (FuelContingencyType == EFuelContingencyType.RCF)
            {
                if (!FlightSpec.IsReducedContingencyFuel)
                {
                    return true;
                }

                return ReducedContingencyFuelViewModel != null && ReducedContingencyFuelViewModel.HaveAnyValuesChanged();
            }

            if (FuelContingencyType == EFuelContingencyType.ERA)
            {
                if (!FlightSpec.IsERAFlight)
                {
                    return true;
                }

                return EnrouteAlternateContingencyFuelViewModel != null && EnrouteAlternateContingencyFuelViewModel.HaveAnyValuesChanged();
            }

            if (FuelContingencyType == EFuelContingencyType.DefaultContingency)
            {
                if (FlightSpec.IsReducedContingencyFuel || FlightSpec.IsERAFlight)
                {
                    return true;
                }
            }

            return false;
        }

        public RelayCommand ApplyCommand { get; set; }

        /// <summary>
        /// Derives the mode from the specification flags, with RCF taking precedence: if both
        /// IsReducedContingencyFuel and IsERAFlight are true, the mode becomes RCF. It does nothing
        /// once the user has overridden the setting, either through the setter or through Apply.
        /// </summary>
        public void SetContingencyFuelByBooleanValues()
        {
            if (FlightDataController.HasUserOverridenDefaultERASetting)
            {
                return;
            }

            if (FlightSpec.IsReducedContingencyFuel)
            {
                _fuelContingencyType = EFuelContingencyType.RCF;
            }
            else if (FlightSpec.IsERAFlight)
            {
                _fuelContingencyType = EFuelContingencyType.ERA;
            }
            else
            {
                _fuelContingencyType = EFuelContingencyType.DefaultContingency;
            }

            InitializeContingencyFuelTypes();

            RaiseAllPropertyChanged();
        }

        public EFuelContingencyType FuelContingencyType
        {
            get { return _fuelContingencyType; }
            // Equal values return early. Set returns true only on an actual change, and only then
            // is the choice recorded as a user override and the children re-initialized.
            set
            {
                if (_fuelContingencyType == value)
                {
                    return;
                }

                if (Set(() => FuelContingencyType, ref _fuelContingencyType, value))
                {
                    FlightDataController.HasUserOverridenDefaultERASetting = true;

                    InitializeContingencyFuelTypes();
                }
            }
        }

        /// <summary>
        /// Each Initialize*Type method returns at once unless the current type matches it, so at
        /// most one of them does any work. The default branch clears both other children, the RCF
        /// branch clears the ERA child, and the ERA branch clears the RCF child.
        /// </summary>
        private void InitializeContingencyFuelTypes()
        {
            InitializeDefaultContingencyFuelType();

            InitializeRCFContingencyFuelType();

            InitializeERAContingencyFuelType();

            // Runs on every mode change or flag-based reset, whichever mode ends up selected.
            FlightDataController.ClearTemporaryMapItems();

            RaiseAllPropertyChanged();
        }

        /// <summary>
        /// Clears the RCF child's state before preparing the ERA child, so values from the previous
        /// mode don't linger.
        /// </summary>
        private void InitializeERAContingencyFuelType()
        {
            if (FuelContingencyType != EFuelContingencyType.ERA)
            {
                return;
            }

            ClearReducedContingencyFuelViewModel();

            InitializeEnrouteAlternateContingencyFuelViewModel();

            // The ERA child's values are loaded again here, after
            // InitializeEnrouteAlternateContingencyFuelViewModel has already loaded them once.
            EnrouteAlternateContingencyFuelViewModel.InitializeValues();

            RaiseAllPropertyChanged();
        }

        private void InitializeRCFContingencyFuelType()
        {
            if (FuelContingencyType != EFuelContingencyType.RCF)
            {
                return;
            }

            ClearEnrouteAlternateContingencyFuelViewModel();

            InitializeReducedContingencyFuelViewModel();

            ReducedContingencyFuelViewModel.InitializeValues();

            RaiseAllPropertyChanged();
        }

        private void ClearEnrouteAlternateContingencyFuelViewModel()
        {
            if (EnrouteAlternateContingencyFuelViewModel == null)
            {
                return;
            }

            EnrouteAlternateContingencyFuelViewModel.Clear();
        }

        private void ClearReducedContingencyFuelViewModel()
        {
            if (ReducedContingencyFuelViewModel == null)
            {
                return;
            }

            ReducedContingencyFuelViewModel.Clear();
        }

        private void ClearDefaultContingencyFuelViewModel()
        {
            if (DefaultContingencyFuelViewModel == null)
            {
                return;
            }

            DefaultContingencyFuelViewModel.Clear();
        }

        private void InitializeDefaultContingencyFuelType()
        {
            if (FuelContingencyType != EFuelContingencyType.DefaultContingency)
            {
                return;
            }

            ClearReducedContingencyFuelViewModel();

            ClearEnrouteAlternateContingencyFuelViewModel();

            InitializeDefaultContingencyFuelViewModel();

            RaiseAllPropertyChanged();
        }

        public Boolean IsERASelected
        {
            get { return FuelContingencyType == EFuelContingencyType.ERA; }
        }

        /// <summary>
        /// Also false while the ERA child has not yet been created, even if ERA is selected.
        /// </summary>
        public Boolean IsERASelectedAndRequired
        {
            get { return IsERASelected && EnrouteAlternateContingencyFuelViewModel != null && EnrouteAlternateContingencyFuelViewModel.IsAirportRequired; }
        }

        public Boolean IsRCFSelected
        {
            get { return FuelContingencyType == EFuelContingencyType.RCF; }
        }

        public EnrouteAlternateContingencyFuelViewModel EnrouteAlternateContingencyFuelViewModel { get; private set; }

        public ReducedContingencyFuelViewModel ReducedContingencyFuelViewModel { get; private set; }

        public DefaultContingencyFuelViewModel DefaultContingencyFuelViewModel { get; private set; }

        /// <summary>
        /// Refreshes this view model's flags and command, then the RCF and ERA children when they
        /// exist; the default child is not refreshed here. IsDirty and ChangesNotAppliedMessage are
        /// raised last.
        /// </summary>
        public void RaiseAllPropertyChanged()
        {
            RaisePropertyChanged(() => FuelContingencyType);
            RaisePropertyChanged(() => IsRCFSelected);
            RaisePropertyChanged(() => IsRCFAvailable);
            RaisePropertyChanged(() => IsERASelected);
            RaisePropertyChanged(() => IsERASelectedAndRequired);
            RaisePropertyChanged(() => IsERAAvailable);
            RaisePropertyChanged(() => IsContingencyFuelTypeChangeAvailable);

            ApplyCommand.RaiseCanExecuteChanged();

            if (ReducedContingencyFuelViewModel != null)
            {
                ReducedContingencyFuelViewModel.RaiseAllPropertyChanged();
            }

            if (EnrouteAlternateContingencyFuelViewModel != null)
            {
                EnrouteAlternateContingencyFuelViewModel.RaiseAllPropertyChanged();
            }

            RaisePropertyChanged(() => IsDirty);
            RaisePropertyChanged(() => ChangesNotAppliedMessage);
        }

        /// <summary>
        /// Blocks switching modes while a flight calculation is pending. The debug message is
        /// logged on every evaluation, that is on each property-change notification.
        /// </summary>
        public Boolean IsContingencyFuelTypeChangeAvailable
        {
            get
            {
                if (FlightDataController.IsAwaitingFlightCalculation)
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - Contingency Fuel Type change is not available due to awaiting flight calculations");

                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// False while a calculation is pending. Otherwise it queries the ERA airport list with an
        /// empty search text and the configured runway-length inclusion flag, and an empty list
        /// makes ERA unavailable.
        /// </summary>
        public Boolean IsERAAvailable
        {
            get
            {
                if (FlightDataController.IsAwaitingFlightCalculation)
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - ERA is not available due to awaiting flight calculations");

                    return false;
                }

                var airports = EnrouteAlternateContingencyFuelViewModel.GetERAAirports(FlightDataController, String.Empty, ShouldIncludeBelowMinReqRwyLengthAirportsInList);

                if (!airports.Any())
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - ERA is not available due to no suitable ERAAirports found");

                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Reads the user's configuration on every access rather than caching it.
        /// </summary>
        public Boolean IsERAEnabled
        {
            get { return ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.IsERAAirportRequiredBool; }
        }
        
        /// <summary>
        /// Requires a finished calculation whose flight log has at least 5 nav events. An empty RCF
        /// airport list is logged and returns false.
        /// </summary>
        public Boolean IsRCFAvailable
        {
            get
            {
                if (FlightDataController.IsAwaitingFlightCalculation)
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - RCF is not available due to awaiting flight calculations");

                    return false;
                }

                if (FlightLog?.NavEvents == null)
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - RCF is not available due to no NavEvents in calculation result");

                    return false;
                }

                // The count is taken from the latest calculation's flight log, so the answer can
                // change after each calculation ends.
                if (FlightLog.NavEvents.Count() < 5)
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                    logger.DebugFormat("PPS-4449 - RCF is not available due to too few NavEvents in calculation result");

                    return false;
                }

                // Uses the same empty search text and runway-length flag as the ERA availability
                // check.
                var airports = ReducedContingencyFuelViewModel.GetRCFAirports(FlightDataController, String.Empty, ShouldIncludeBelowMinReqRwyLengthAirportsInList);

                if (!airports.Any())
                {
                    var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));

                    logger.DebugFormat("PPS-4449 - RCF is not available due to no suitable RCFAirports found");

                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Reads IsRCFERAAirportRequiredBool, a different feature flag from the one IsERAEnabled
        /// uses, and reads it again on every access.
        /// </summary>
        public Boolean IsRCFEnabled
        {
            get { return ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.IsRCFERAAirportRequiredBool; }
        }

        /// <summary>
        /// Forwards only to the RCF child and does nothing before that child exists.
        /// </summary>
        public void UpdateInvalidRouteWarnings()
        {
            if (ReducedContingencyFuelViewModel != null)
            {
                ReducedContingencyFuelViewModel.UpdateInvalidRouteWarnings();
            }
        }

        protected CFlightDataController FlightDataController
        {
            get { return _fuelViewModel?.FlightDataController; }
        }

        protected EFlightLog FlightLog
        {
            get { return _fuelViewModel?.FlightLog; }
        }

        protected EFlightSpecification FlightSpec
        {
            get { return _fuelViewModel?.FlightSpec; }
        }

        /// <summary>
        /// Null whenever the fuel view model or its flight specification is null.
        /// </summary>
        protected IUser User
        {
            get { return FlightSpec?.User; }
        }

        /// <summary>
        /// Follows the same mode-versus-flag logic as HaveAnyValuesChanged, but asks the children
        /// for IsDirty, and in default mode also asks the default child. For example, with ERA
        /// selected and IsERAFlight false, the result is true. With ERA selected, IsERAFlight true
        /// and no ERA child yet, the result is false.
        /// </summary>
        public Boolean IsDirty
        {
            get
            {
                if (FuelContingencyType == EFuelContingencyType.DefaultContingency)
                {
                    if (FlightSpec.IsERAFlight || FlightSpec.IsReducedContingencyFuel)
                    {
                        var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                        logger.DebugFormat("PPS-4449 - ContingencyFuelViewModel is dirty - FuelContingencyType == EFuelContingencyType.DefaultContingency && (FlightSpec.IsERAFlight || FlightSpec.IsReducedContingencyFuel)");

                        return true;
                    }

                    return DefaultContingencyFuelViewModel != null && DefaultContingencyFuelViewModel.IsDirty();
                }

                if (FuelContingencyType == EFuelContingencyType.ERA)
                {
                    if (!FlightSpec.IsERAFlight)
                    {
                        var logger = ASLogManager.Instance.GetLogger(typeof(ContingencyFuelViewModel));
                        logger.DebugFormat("PPS-4449 - ContingencyFuelViewModel is dirty - FuelContingencyType == EFuelContingencyType.ERA && !FlightSpec.IsERAFlight");

                        return true;
                    }

                    return EnrouteAlternateContingencyFuelViewModel != null && EnrouteAlternateContingencyFuelViewModel.IsDirty();
                }

                if (FuelContingencyType == EFuelContingencyType.RCF)
                {
                    if (!FlightSpec.IsReducedContingencyFuel)
                    {
                        return true;
                    }
                 
                    return ReducedContingencyFuelViewModel != null && ReducedContingencyFuelViewModel.IsDirty();
                }

                return false;
                
            }
        }

        /// <summary>
        /// An empty string when nothing is pending, otherwise the localized not-applied text.
        /// Reading it evaluates IsDirty, which may write debug log entries.
        /// </summary>
        public string ChangesNotAppliedMessage
        {
            get
            {
                return !IsDirty ? String.Empty : Strings.FuelView_ChangesNotAppliedMessage;
            }
        }
    }
}
