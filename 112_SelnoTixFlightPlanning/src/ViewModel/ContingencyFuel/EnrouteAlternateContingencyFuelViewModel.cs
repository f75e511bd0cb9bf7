/*
 * Lets the user pick an en-route alternate airport for contingency fuel, reading whether one is
 * required from the reduced contingency settings or the ordinary contingency settings, as chosen
 * at construction. Candidate airports come from the flight data controller's spec and log through
 * an ERAHandler, are turned into display items and are rebuilt on every read of the collection.
 * InitializeValues must run once a flight spec exists: it sets IsAirportRequired, then either
 * picks a default candidate or loads the spec's stored airport. The working Airport is compared
 * with the spec to decide dirtiness, and ApplyContingencyFuel writes it back.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Controller.FlightDataController.ReducedContingencyFuel;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.FlightPlanning.ViewModel.ContingencyFuel
{
    public class EnrouteAlternateContingencyFuelViewModel : SpecificContingencyFuelTypeViewModelBase
    {
        /// <summary>
        /// Raised by every assignment to SelectedAirport, even when the airport stays the same.
        /// </summary>
        public event EventHandler ValuesChanged;

        public EnrouteAlternateContingencyFuelViewModel(FuelViewModel fuelViewModel, bool isRcfEraModel) : base(fuelViewModel)
        {
            // Selects which settings block InitializeValues reads IsAirportRequired from.
            IsRcfEraModel = isRcfEraModel;
        }

        public bool IsRcfEraModel { get; }

        /// <summary>
        /// Builds the whole candidate list on each read, and is false whenever the controller, spec
        /// or log is missing.
        /// </summary>
        public override bool IsERAAvailable => GetERAAirports().Count > 0;

        public override void RaiseAirportSearchPropertyChanged()
        {
            RaisePropertyChanged(() => AirportSearchText);
            RaisePropertyChanged(() => AirportCollection);
        }

        public override NewAirportDisplayItem SelectedAirport
        {
            get
            {
                if (Airport == null) return null;

                return FlightViewModel.ConvertSingleAirportToAirportDisplayItem(User, Airport, FlightDataController.Aircraft);
            }
            set
            {
                // A null item clears Airport, and so does an item whose airport is not an
                // EAirport, because of the as cast.
                if (value != SelectedAirport)
                    Airport = value?.Airport as EAirport;

                // Listeners are notified after every assignment, whether or not Airport changed.
                RaiseValuesChanged();
                RaisePropertyChanged("SelectedAirport");
            }
        }

        private void RaiseValuesChanged()
        {
            ValuesChanged?.Invoke(this, EventArgs.Empty);
        }

        public void SetIsAirportRequired(bool? isAirportRequired)
        {
            // A null argument counts as not required.
            IsAirportRequired = isAirportRequired.HasValue && isAirportRequired.Value;
        }

        private string m_AirportSearchText;
        public override string AirportSearchText
        {
            get => m_AirportSearchText;
            set
            {
                if (m_AirportSearchText != value)
                {
                    m_AirportSearchText = value;
                    // Notifying the collection makes bound views read it again, which rebuilds the
                    // list filtered by the new text.
                    RaisePropertyChanged(() => AirportCollection);
                    RaisePropertyChanged(() => AirportSearchText);
                }
            }
        }

        /// <summary>
        /// A new Lazy is returned on each read, so every access that reads Value runs the airport
        /// query again.
        /// </summary>
        public override Lazy<ObservableCollection<NewAirportDisplayItem>> AirportCollection =>
            new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => GetERAAirports());

        public override void RaiseAllPropertyChanged()
        {
            RaiseAllERAPropertyChanged();
        }

        protected override void SetSelectedAirport()
        {
            if (FlightSpec == null)
                return;

            if (!IsAirportRequired)
                return;

            // Assigning through the setter also raises ValuesChanged and the SelectedAirport
            // notification.
            SelectedAirport = FlightViewModel.ConvertSingleAirportToAirportDisplayItem(User, Airport, FlightDataController.Aircraft);
        }

        private ObservableCollection<NewAirportDisplayItem> GetERAAirports()
        {
            return GetERAAirports(FlightDataController, AirportSearchText, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
        }

        public static ObservableCollection<NewAirportDisplayItem> GetERAAirports(CFlightDataController flightDataController, string airportSearchText, bool shouldIncludeBelowMinReqRwyLengthAirportsInList)
        {
            // Returns an empty list when the controller, its spec or its log is missing.
            if (flightDataController == null || flightDataController.FlightSpec == null || flightDataController.FlightLog == null)
                return new ObservableCollection<NewAirportDisplayItem>();

            var spec = flightDataController.FlightSpec;
            var user = spec.User;

            var flightLog = flightDataController.FlightLog;

            // Initialize an ERAHandler.
            var eraHandler = new ERAHandler(spec, flightLog);

            // Get a list of the airports to be used in the airport selector.  This does not depend on the runway filter setting.
            var airports = eraHandler.GetERAAirports_NoRunwayLengthFilter(airportSearchText).ToList();

            // Stays null when the controller proposes no en-route alternates.
            IEnumerable<IAirport> userERAAirports = null;

            var enRouteAlternateProposals = flightDataController.GetEnRouteAlternates(spec).ToList();
            if (enRouteAlternateProposals.Any())
            {
                // Flattens the airports of every proposal and skips proposals whose
                // AlternateAirports is null.
                var eraAirports = enRouteAlternateProposals.Where(era => era.AlternateAirports != null).SelectMany(era => era.AlternateAirports, (era, ap) => ap).ToList();
                userERAAirports = eraHandler.GetUserERAAirports_NoRunwayLengthFilter(eraAirports).ToList();
            }

            // Determine the decision point, which is used to calculate the distance of an airport from the decision point.
            var decisionPoint = eraHandler.GetDecisionPosition();

            // Find the minimum runway length.
            var minimumRunwayLength = FlightViewModel.GetMinimumRunwayLength(flightDataController?.Aircraft?.Type);

            // The decision point and the aircraft's minimum runway length go to the conversion
            // along with the flag that keeps airports below that length in the list.
            return FlightViewModel.ConvertAirportListToAirportDisplayItems(user, airports, userERAAirports, decisionPoint, minimumRunwayLength, shouldIncludeBelowMinReqRwyLengthAirportsInList);
        }

        protected IAirport GetFirstValidERAAirport()
        {
            var eras = GetERAAirports();
            // Takes the first priority item that is Selectable. Failing that, it takes the first
            // Selectable item, or simply the first item when below-minimum airports are allowed.
            // For [A priority but not Selectable, B Selectable], B is chosen, and with the flag
            // set A is still skipped by the first test but picked by the second. The result is
            // null for an empty list.
            var airport =
                eras.Where(x => x.IsPriority)
                    .FirstOrDefault(x => x.SelectabilityStatus == AirportSelectabilityStatus.Selectable)?.Airport ??
                eras.FirstOrDefault(x => x.SelectabilityStatus == AirportSelectabilityStatus.Selectable
                                         || ShouldIncludeBelowMinReqRwyLengthAirportsInList)?.Airport;

            return airport;
        }

        private bool ApplyERAOptions_CanExecute()
        {
            return HaveERAValuesChanged();
        }

        /// <summary>
        /// Returns whether the selected ERA airport has changed.
        /// </summary>
        /// <returns>True if the selected ERA airport has been changed</returns>
        private bool HaveERAValuesChanged()
        {
            return FlightSpec != null && FlightSpec.ERAAirport != Airport;
        }

        public override void InitializeValues()
        {
            if (FlightSpec == null)
                return;

            // If the chosen settings block is null, IsAirportRequired keeps its earlier value.
            if (!IsRcfEraModel && FlightSpec.ContingencyFuelSettings != null)
                IsAirportRequired = FlightSpec.ContingencyFuelSettings.IsERAAirportRequired;
            if (IsRcfEraModel && FlightSpec.RcfSettings != null)
                IsAirportRequired = FlightSpec.RcfSettings.IsERAAirportRequired;

            if (ShouldInitializeDefaultValues())
            {
                // Defaults apply only when the spec stores no ERA airport. The early return skips
                // RaiseAllPropertyChanged, so notifications then come only through
                // SetSelectedAirport, and none come when no airport is required.
                InitializeDefaultValues();
                return;
            }

            if(IsAirportRequired)
                Airport = (FlightSpec?.ERAAirport) as EAirport;

            RaiseAllPropertyChanged();
        }

        private void InitializeDefaultValues()
        {
            if (FlightSpec == null)
                return;

            if (!IsAirportRequired)
                return;

            // The cast yields null if the chosen candidate is not an EAirport.
            Airport = GetFirstValidERAAirport() as EAirport;

            SetSelectedAirport();
        }

        private bool ShouldInitializeDefaultValues()
        {
            if (FlightSpec == null)
                return false;

            if (FlightSpec.ERAAirport == null)
                return true;

            return false;
        }

        private void RaiseAllERAPropertyChanged()
        {
            RaisePropertyChanged(() => Airport);
            RaisePropertyChanged(() => SelectedAirport);
            RaisePropertyChanged(() => AirportCollection);
            RaisePropertyChanged(() => IsERAAvailable);
            RaisePropertyChanged(() => IsAirportRequired);
        }

        public bool HaveAnyValuesChanged()
        {
            if (FlightSpec == null)
                return false;
            
            if (!IsAirportRequired)
                return false;

            // When no airport is required this is never reached, so a differing Airport does not
            // count as a change.
            var isDirty = Airport != FlightSpec.ERAAirport;

            if (isDirty)
            {
                ASLogManager.Instance.GetLogger(typeof(EnrouteAlternateContingencyFuelViewModel))
                    .DebugFormat("PPS-4449 - EnrouteAlternateContingencyFuelViewModel is dirty - Airport has changed");
            }

            return isDirty;
        }

        public void Clear()
        {
            Airport = null;
            // Clearing the search text notifies the collection only if the text was not already
            // null.
            AirportSearchText = null;
        }

        public override void ApplyContingencyFuel()
        {
            if (FlightSpec == null)
                return;

            // The spec gets the working Airport even when no airport is required, which can be
            // null.
            FlightSpec.ERAAirport = Airport;

            DisableRCFValues();
        }

        public bool IsDirty()
        {
            // A dirty result is logged both here and inside HaveAnyValuesChanged.
            var isDirty = HaveAnyValuesChanged();

            if (isDirty)
            {
                ASLogManager.Instance.GetLogger(typeof(EnrouteAlternateContingencyFuelViewModel))
                    .DebugFormat("PPS-4449 - EnrouteAlternateContingencyFuelViewModel is dirty - some value(s) have changed");
            }

            return isDirty;
        }
    }
}
