/*
 * Base for the view models of each contingency fuel type. The flight data controller, flight log,
 * flight specification and user are all read through the FuelViewModel given at construction, and
 * are null when it or the chain is null. Derived classes supply airport search, selection,
 * initialization and applying the fuel. The base adds a command that shows a picked airport with
 * its distance to destination, a command that opens airport information, and helpers that clear
 * the reduced contingency fuel and ERA fields on the flight specification.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.UIInfrastructure.ViewModels;
using System.Collections.ObjectModel;
using System.Windows.Threading;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.NavigationDatabase.Entity;
using GalaSoft.MvvmLight.Command;
using System.Windows;
using CErrorController;

namespace SelnoTix.FlightPlanning.ViewModel.ContingencyFuel
{
    public abstract class SpecificContingencyFuelTypeViewModelBase : ASViewModelBase
    {
        private FuelViewModel fuelViewModel;

        #region Public Properties
        public abstract bool IsERAAvailable { get; }
        #endregion

        #region Abstract Methods
        public abstract void RaiseAllPropertyChanged();
        public abstract NewAirportDisplayItem SelectedAirport { get; set; }
        public abstract string AirportSearchText { get; set; }
        public abstract Lazy<ObservableCollection<NewAirportDisplayItem>> AirportCollection { get; }
        public abstract void RaiseAirportSearchPropertyChanged();
        protected abstract void SetSelectedAirport();
        public abstract void InitializeValues();
        public abstract void ApplyContingencyFuel();
        #endregion Abstract Methods

        protected SpecificContingencyFuelTypeViewModelBase(FuelViewModel fuelViewModel)
        {
            // This must be stored before the configuration read below, which reaches User through
            // it.
            this.fuelViewModel = fuelViewModel;

            try
            {
                // The setter calls the abstract RaiseAirportSearchPropertyChanged, so derived
                // overrides run before their own constructor bodies and must cope with fields set
                // only there.
                ShouldIncludeBelowMinReqRwyLengthAirportsInList = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.User).Features.AirportBelowMinReqRwyLengthVisibleBool;
            }
            catch (Exception e)
            {
                // The exception is written to the console and rethrown, so a configuration failure
                // stops construction.
                Console.WriteLine(e);
                throw;
            }

            this.AirportSelectedInListCommand = new RelayCommand<NewAirportDisplayItem>(a => this.DoAirportSelectedInList(a));
            // FlightDataController, its User and DepartureTime are read when the command executes,
            // not at construction.
            LaunchAirportInfoCommand = new RelayCommand<EAirport>(airport => 
                FlightDataController.RaiseLaunchAirportInformationAsChildWindow(FlightDataController.User, airport.Identifier, FlightDataController.DepartureTime));
        }

        #region Commands
        #region AirportSelectedInListCommand
        public RelayCommand<NewAirportDisplayItem> AirportSelectedInListCommand { get; set; }
        #endregion AirportSelectedInListCommand

        #region LaunchAirportInfoCommand
        public RelayCommand<EAirport> LaunchAirportInfoCommand { get; set; }
        #endregion LaunchAirportInfoCommand
        #endregion Commands

        #region Protected Methods
        protected void DoAirportSelectedInList(NewAirportDisplayItem airportDisplayItem)
        {
            if (airportDisplayItem == null || airportDisplayItem.Airport == null)
                return;

            var iAirport = airportDisplayItem.Airport;

            // Requires a flight data controller with a destination airport; the computed distance
            // is formatted straight into the display text of the added visualization item.
            var avi = new AirportVisualizationItem(iAirport)
            {
                AdditionalDisplayInfo = $"Distance to destination: {iAirport.Position.CalcDistanceTo(FlightDataController.DestinationAirport.Position, true)}"
            };

            FlightDataController.AddVisualizationAirportItem(avi);
        }
        #endregion Protected Methods

        #region Public Properties
        /// <summary>
        /// Recomputed on each read from the current aircraft type, which is passed as null when no
        /// aircraft is set.
        /// </summary>
        public ASLength MinimumRunwayLength => FlightViewModel.GetMinimumRunwayLength(this.FlightDataController.Aircraft?.Type);

        #region ShouldIncludeBelowMinReqRwyLengthAirportsInList
        /// <summary>
        /// Derived classes that write this field directly skip both notifications the property
        /// raises.
        /// </summary>
        protected bool m_ShouldIncludeBelowMinReqRwyLengthAirportsInList;

        public bool ShouldIncludeBelowMinReqRwyLengthAirportsInList
        {
            get { return m_ShouldIncludeBelowMinReqRwyLengthAirportsInList; }
            set
            {
                m_ShouldIncludeBelowMinReqRwyLengthAirportsInList = value;
                RaisePropertyChanged(() => ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                // Also asks the derived class to re-raise its airport search notifications.
                RaiseAirportSearchPropertyChanged();
            }
        }
        #endregion ShouldIncludeBelowMinReqRwyLengthAirportsInList

        public bool IsAirportRequired { get; set; }
        public EAirport Airport { get; set; }
        #endregion Public Properties

        #region Protected Properties
        protected CFlightDataController FlightDataController => fuelViewModel?.FlightDataController;
        protected EFlightLog FlightLog => fuelViewModel?.FlightLog;
        protected EFlightSpecification FlightSpec => fuelViewModel?.FlightSpec;
        protected IUser User => FlightSpec?.User;
        #endregion Protected Properties

        /// <summary>
        /// Does nothing without a flight specification; otherwise it turns off reduced contingency
        /// fuel and clears its airport, routes, alternate and waypoint together.
        /// </summary>
        protected void DisableRCFValues()
        {
            if (FlightSpec == null)
                return;

            FlightSpec.IsReducedContingencyFuel = false;
            FlightSpec.RCFAirport = null;
            FlightSpec.RCFRoute = null;
            FlightSpec.RCFAlternate = null;
            FlightSpec.RCFALTRoute = null;
            FlightSpec.RCFWaypoint = null;
        }

        /// <summary>
        /// Follows the same pattern for ERA: the flag and the ERA airport are cleared together.
        /// </summary>
        protected void DisableERAValues()
        {
            if (FlightSpec == null)
                return;

            FlightSpec.IsERAFlight = false;
            FlightSpec.ERAAirport = null;
        }
    }
}
