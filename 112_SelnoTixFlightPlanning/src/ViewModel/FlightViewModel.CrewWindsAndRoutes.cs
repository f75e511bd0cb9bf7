/*
 * Binds crew, wind, route, distance, title and tooltip values for the flight-planning screen onto
 * the flight specification (Flight) and FlightDataController. Most setters write straight through
 * to those objects and then raise a change notification, while many getters recompute their value
 * on every read and do not raise notifications of their own. The raiseCrewChanges,
 * raiseFuelPropertyChanges and RaiseMassPropertyChanges helpers refresh such properties in groups.
 * Choosing a wind type stores it on the flight, then re-checks wind data availability, which sets
 * the warning text and visibility. The CanExecute methods gate launching the ETOPS alternate
 * selector, PDP planning and risk assessment.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using ConfigurationUtilities;
using Infrastructure.BaseClasses;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.IO;
using System.Windows;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Windows.Controls;


using SelnoTix.UIInfrastructure;
using SelnoTix.UIInfrastructure.Interfaces;

using System.Reflection;
using SelnoTix.FlightPlanningViewBaseClasses;
namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        /// <summary>
        /// First officer, stored on FlightDataController; the setter writes there first and then
        /// notifies, so bindings read back the stored value.
        /// </summary>
        public ICrewMember FO
        {
            get
            {
                return FlightDataController.FO;
            }
            set
            {
                FlightDataController.FO = value;
                RaisePropertyChanged(() => FO);
            }
        }

        /// <summary>
        /// Space-separated IDs of the cabin attendants found in the aircraft structure's crew
        /// compartments, rebuilt on every read.
        /// </summary>
        public string CAList
        {
            get
            {
                // The backing field is cleared on each read, so a value assigned through the
                // setter is replaced the next time the getter runs.
                _CAList = string.Empty;

                if (AircraftState != null)
                {
                    // AircraftState.Structure is cast to EStructure with 'as', and each returned
                    // crew is cast to ECrew to reach its CrewMember.
                    List<IECrew> allCrews = (AircraftState.Structure as EStructure).CrewCompartmentList.GetCrewByType(CrewType.CrewAttendant);
                    if (allCrews != null && allCrews.Count > 0)
                    {
                        foreach (IECrew crew in allCrews)
                        {
                            var localCrew = (ECrew)crew;
                            // Each ID is followed by a space, so crew members with IDs A1 and B2
                            // give "A1 B2 " with a trailing space; with no attendants the result
                            // stays empty.
                            _CAList += localCrew.CrewMember.CrewMemberID + " ";
                        }
                    }
                }

                return _CAList;
            }
            set
            {
                _CAList = value;
            }
        }

        /// <summary>
        /// Same construction as CAList, but collects crew of type AdditionalCrewMember; it is also
        /// rebuilt and cleared on every read.
        /// </summary>
        public string ACMList
        {
            get
            {
                _ACMList = string.Empty;

                if (AircraftState != null)
                {
                    List<IECrew> allCrews = (AircraftState.Structure as EStructure).CrewCompartmentList.GetCrewByType(CrewType.AdditionalCrewMember);
                    if (allCrews != null && allCrews.Count > 0)
                    {
                        foreach (IECrew crew in allCrews)
                        {
                            var localCrew = (ECrew)crew;
                            _ACMList += localCrew.CrewMember.CrewMemberID + " ";
                        }
                    }
                }

                return _ACMList;
            }
            set
            {
                _ACMList = value;
            }
        }

        /// <summary>
        /// Great-circle distance from the controller, rounded to a whole number in the display
        /// length unit; a null distance stays null.
        /// </summary>
        public SelnoTix.Utility.ASUnits.Length.ASLength GreatcircleDistance
        {
            get
            {
                return formatDistance(FlightDataController.GreatcircleDistance);
            }
        }

        /// <summary>
        /// The alternate 1, alternate 2 and departure alternate distances go through the same
        /// formatDistance rounding as the main distance.
        /// </summary>
        public SelnoTix.Utility.ASUnits.Length.ASLength ALT1GreatcircleDistance
        {
            get
            {
                return formatDistance(FlightDataController.ALT1GreatcircleDistance);
            }
        }

        public SelnoTix.Utility.ASUnits.Length.ASLength ALT2GreatcircleDistance
        {
            get
            {
                return formatDistance(FlightDataController.ALT2GreatcircleDistance);
            }
        }

        public SelnoTix.Utility.ASUnits.Length.ASLength DALTGreatcircleDistance
        {
            get
            {
                return formatDistance(FlightDataController.DALTGreatcircleDistance);
            }
        }





        /// <summary>
        /// Fields that identify the flight can be edited only while a flight is loaded and has not
        /// yet been uploaded to crew briefing; with no flight they are disabled.
        /// </summary>
        public bool AreUniqueFieldsEnabled
        {
            get
            {
                if (Flight != null && !Flight.WasUploadedToCrewbriefing)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Adds one more condition to AreUniqueFieldsEnabled: the departure airport stays locked
        /// for a reclearance flight even before upload.
        /// </summary>
        public bool IsDepartureAirportEnabled
        {
            get
            {
                if (Flight != null && !Flight.WasUploadedToCrewbriefing && !Flight.IsReclearenceFlight)
                {
                    return true;
                }
                return false;
            }
        }



        /// <summary>
        /// Builds a new DispatchView on each call, with DispatchViewModel as its DataContext.
        /// </summary>
        DispatchView InitializeDispatchView()
        {
            return new DispatchView
            {
                DataContext = this.DispatchViewModel
            };
        }
        
        /// <summary>
        /// Converts the current flight and its flight log into an EDTOFlightLog and publishes it as
        /// an application event for manual ATC editing, showing a wait cursor until the event has
        /// been raised.
        /// </summary>
        private void EditATCManuallyClicked(object sender, System.EventArgs e)
        {
            using (new WindowWaitCursor())
            {
                EDTOFlightLog flightLog = DTOFlightLogConverter.ToDTOFlightLog(this.Flight, FlightDataController.FlightLog);
                // The handler matched by the "EditFlightManually" identifier receives an object
                // array in a fixed order: the flight log DTO, the log's AFTN addresses, then the
                // flight's user.
                Module.RaiseApplicationEvent(new ApplicationEvent()
                {
                    Data = new object[] { flightLog, FlightDataController.FlightLog.AFTNAddresses, this.Flight.User },
                    EventIdentifier = "EditFlightManually"
                });
            }
        }

        /// <summary>
        /// Sets the wind warning from the current flight's wind settings. When the controller, the
        /// flight or the selected wind type is missing, it returns without touching the warning, so
        /// the previous state stays shown.
        /// </summary>
        private void CheckWindOptions()
        {
            if (FlightDataController == null || Flight == null || SelectedWindType == null)
            {
                return;
            }

            // IsWindStatusValid already sets the visibility and the message text; this method
            // applies the same result again.
            if (IsWindStatusValid(Flight))
            {
                IsWindWarningVisible = false;
                return;
            }

            IsWindWarningVisible = true;
        }

        /// <summary>
        /// Returns false only for a forecasted wind type whose data the controller reports as
        /// unavailable at the flight's departure time; historical, fixed-component and customized
        /// types always pass.
        /// </summary>
        private bool IsWindStatusValid(EFlightSpecification flightSpec)
        {
            // A missing specification counts as valid, and the warning is left as it is.
            if (flightSpec == null)
            {
                return true;
            }

            // Failing check: the message is built first and the warning shown after, so the text
            // is in place by the time visibility changes.
            if (flightSpec.SelectedWindType.IsForecastedType && !FlightDataController.AreForecastedWindsAvailable(flightSpec.DepartureTime))
            {
                WindWarningContent = "No valid wind data for the time of this flight";

                var availability = FlightDataController.GetForecastedWindsAvailability();
                if (!string.IsNullOrEmpty(availability))
                {
                    // When the controller reports availability text, it is appended on a new line
                    // below the fixed message; an empty or null report leaves only the first line.
                    WindWarningContent += string.Format("\r\n{0}", availability);
                }

                IsWindWarningVisible = true;

                return false;
            }
            
            // Passing the check hides the warning but keeps the old WindWarningContent text.
            IsWindWarningVisible = false;

            return true;
        }

        /// <summary>
        /// Wind type stored on the flight specification; with no flight loaded the getter returns
        /// null and the setter does nothing.
        /// </summary>
        public IEWindType SelectedWindType
        {
            get 
            {
                if (Flight == null)
                {
                    return null;
                }

                return Flight.SelectedWindType;
            }
            set
            {
                if (Flight == null)
                {
                    return;
                }

                // The value must be stored before CheckWindOptions runs, because the check reads
                // the wind type back from Flight.
                Flight.SelectedWindType = value;

                CheckWindOptions();

				// Picking the customized historical type opens the customized winds panel; picking
				// any other type does not close it here.
				if(value is CustomizedHistoricalWindType)
                {
                    this.CustomizedWindsViewModel.Show = true;
                }
				// SelectedWindTypeName is derived from SelectedWindType, so it is notified as
				// well.
				RaisePropertyChanged(() => this.SelectedWindType);
                RaisePropertyChanged(() => this.SelectedWindTypeName);
            }
        }

        /// <summary>
        /// Numeric wind type value on the flight; reads 0 and ignores writes while no flight is
        /// loaded.
        /// </summary>
        public int SelectedWindTypeValue
        {
            get
            {
                if (Flight == null)
                {
                    return 0;
                }

                return Flight.SelectedWindTypeValue;
            }
            set
            {
                if (Flight == null)
                {
                    return;
                }

                Flight.SelectedWindTypeValue = value;
                RaisePropertyChanged(() => this.SelectedWindTypeValue);
            }
        }

        /// <summary>
        /// Display name of the selected wind type, or an empty string when there is none.
        /// </summary>
        public string SelectedWindTypeName
        {
            get
            {
                if (this.SelectedWindType == null)
                {
                    return "";
                }

                return this.SelectedWindType.Name;
            }
        }
        /// <summary>
        /// Drives the visibility of the wind warning; every assignment raises a notification, even
        /// when the value does not change.
        /// </summary>
        public bool IsWindWarningVisible
        {
            get
            {
                return m_IsWindWarningVisible;
            }
            set
            {
                m_IsWindWarningVisible = value;
                RaisePropertyChanged(() => IsWindWarningVisible);
            }
        }
        /// <summary>
        /// Text shown in the wind warning, written by IsWindStatusValid.
        /// </summary>
        public string WindWarningContent
        {
            get
            {
                return m_WindWarningContent;
            }
            set
            {
                m_WindWarningContent = value;
                RaisePropertyChanged(() => WindWarningContent);
            }
        }

        public ObservableCollection<IEWindType> WindOptions { get; set; }
        /// <summary>
        /// Fills the wind type choices with new instances of the four types, in the order the
        /// selector lists them.
        /// </summary>
        private void InitializeWindOptionSelector()
        {
            this.WindOptions = new ObservableCollection<IEWindType> {
                new ForecastedWindType(),
                new HistoricalWindType(),
                new FixedComponentWindType(),
                new CustomizedHistoricalWindType()
            };
        }
        /// <summary>
        /// Forwards to the Show flag of the customized historical winds view model, which the
        /// SelectedWindType setter also sets directly.
        /// </summary>
        public bool ShowCustomizedWindOptions
        {
            get
            {
                return this.CustomizedWindsViewModel.Show;
            }
            set
            {
                this.CustomizedWindsViewModel.Show = value;
                RaisePropertyChanged(() => ShowCustomizedWindOptions);
            }
        }

        public CustomizedHistoricalWindsViewModel GetCustomizedHistoricalWindsViewModel()
        {
            return CustWindsViewModel;
        }

        /// <summary>
        /// Returns the CustWindsViewModel field through GetCustomizedHistoricalWindsViewModel.
        /// </summary>
        public CustomizedHistoricalWindsViewModel CustomizedWindsViewModel
        {
            get
            {
                return this.GetCustomizedHistoricalWindsViewModel();
            }
        }

        /// <summary>
        /// Included month range of a customized historical wind type; any other selected type gives
        /// an empty string.
        /// </summary>
        public string CustomizedHistoricalWindsSelectedMonths
        {
            get
            {
                string selectedMonths = string.Empty;

                if(this.Flight.SelectedWindType is SelnoTix.Domain.ASFlight.FlightSpecification.CustomizedHistoricalWindType)
                {
                    selectedMonths = ((SelnoTix.Domain.ASFlight.FlightSpecification.CustomizedHistoricalWindType)this.Flight.SelectedWindType).IncludedMonthsRange;
                }
                return selectedMonths;
            }
        }
        /// <summary>
        /// Probability of a customized historical wind type with a percent suffix, for example 75
        /// becomes "75 %".
        /// </summary>
        public string CustomizedHistoricalWindsProbability
        {
            get
            {
                string probability = string.Empty;

                if (this.Flight.SelectedWindType is SelnoTix.Domain.ASFlight.FlightSpecification.CustomizedHistoricalWindType)
                {
                    SelnoTix.Domain.ASFlight.FlightSpecification.CustomizedHistoricalWindType custWindType = (SelnoTix.Domain.ASFlight.FlightSpecification.CustomizedHistoricalWindType)this.Flight.SelectedWindType;
                    // The probability stays empty until at least one month is included in the
                    // customized type.
                    if (custWindType.IncludedMonths.Count > 0)
                    {
                        probability  = custWindType.Probability.ToString() + " %";
                    }
                }                
                return probability;
            }
        }
        /// <summary>
        /// Short label for the special fuel and planning conditions. The ETOPS part can combine
        /// with one of RCF, ERA or IAP, picked in that order of precedence.
        /// </summary>
        public string SpecialConditionsText
        {
            get
            {
                var builder = string.Empty;
                // The ETOPS part carries the icing percentage, for example "ETP/ETOPS (5%)" when
                // IcingPercentage is 5.
                if (this.Flight.IsExOPSFlight)
                {
                    builder = "ETP/ETOPS";
                    builder += $" ({this.Flight.IcingPercentage}%)";
                }

                // The three branches are exclusive, so a flight with reduced contingency fuel and
                // ERA shows only RCF; with ETOPS and icing 5 the result is "ETP/ETOPS (5%) & RCF".
                if (this.Flight.IsReducedContingencyFuel)
                {
                    if (!string.IsNullOrEmpty(builder))
                    {
                        builder += " & ";
                    }

                    builder += "RCF";
                    return builder;
                }
                else if (this.Flight.IsERAFlight)
                {
                    if (!string.IsNullOrEmpty(builder))
                    {
                        builder += " & ";
                    }

                    builder += "ERA";
                    return builder;
                }
                else if (this.Flight.ShouldUseIsolatedAerodromeProcedure)
                {
                    if (!string.IsNullOrEmpty(builder))
                    {
                        builder += " & ";
                    }

                    builder += "IAP";
                    return builder;
                }

                // Reached only when none of the three flags is set, leaving either the ETOPS part
                // or an empty string.
                return builder;
            }
        }

        /// <summary>
        /// Builds the window title from the first matching case: reclearance, ETOPS, ordinary
        /// route, or the fixed fallback, and then notifies the binding.
        /// </summary>
        private void SetTitle()
        {
            // A departure date of DateTime.MinValue counts as unset, and any of the cases below
            // then falls through to the generic title.
            if (Flight != null && Flight.IsReclearenceFlight && 
                DestinationAirport != null && DepartureDate > DateTime.MinValue)
            {
                // A reclearance title uses only the destination, in the form "RIF - DEST -
                // yyyyMMdd HH:mm".
                Title = string.Format("RIF - {0} - {1}", this.DestinationAirport.Airport.Identifier, DepartureDate.ToString("yyyyMMdd HH:mm"));
            }

            else
            if (DepartureAirport != null && DestinationAirport != null && DepartureDate > DateTime.MinValue && FlightDataController.FlightSpec.IsExOPSFlight)
            {
                // Format argument {3} is the literal "ETOPS", so the title reads "(ETOPS) DEP -
                // DEST - yyyyMMdd HH:mm".
                Title = string.Format("({3}) {0} - {1} - {2}", this.DepartureAirport.Airport.Identifier, this.DestinationAirport.Airport.Identifier, DepartureDate.ToString("yyyyMMdd HH:mm"), "ETOPS");
            }

            else
            if (DepartureAirport != null && DestinationAirport != null && DepartureDate > DateTime.MinValue)
            {
                // Ordinary title "DEP - DEST - yyyyMMdd HH:mm", using the airport identifiers.
                Title = string.Format("{0} - {1} - {2}", this.DepartureAirport.Airport.Identifier, this.DestinationAirport.Airport.Identifier, DepartureDate.ToString("yyyyMMdd HH:mm"));
            }
            else
            {
                // Used when an airport or the departure date is missing.
                Title = "Flight Planning";
            }
            RaisePropertyChanged(() => this.Title);
        }

        /// <summary>
        /// Tooltip for the flight number label; once the unique fields are locked, a lock notice
        /// and a hint about creating a copy are added around the normal text.
        /// </summary>
        public string FLTNumberLabelHoverString
        {
            get
            {
                var hoverString = HoverStrings.FlightViewModel_FltNumberLabelContent_Hover;
                if (!AreUniqueFieldsEnabled)
                {
                    // {3} is a line break used twice each time, so the result is the lock notice,
                    // a blank line, the normal tooltip, a blank line and then the copy hint.
                    hoverString = string.Format("{0}{3}{3}{1}{3}{3}{2}", HoverStrings.FieldIsLockedDueToFlightDispatchedLabelHoverText, hoverString,
                        HoverStrings.FieldIsLockedLabelHoverTextCreateCopyHint, Environment.NewLine);
                }
                return hoverString;
            }
        }

        /// <summary>
        /// The date, departure time, departure airport and destination tooltips below follow the
        /// same pattern, each with its own base text.
        /// </summary>
        public string DateOfFlightLabelHoverString
        {
            get
            {
                var hoverString = HoverStrings.FlightViewModel_DOFLabelContent_Hover;
                if (!AreUniqueFieldsEnabled)
                {
                    hoverString = string.Format("{0}{3}{3}{1}{3}{3}{2}", HoverStrings.FieldIsLockedDueToFlightDispatchedLabelHoverText, hoverString,
                        HoverStrings.FieldIsLockedLabelHoverTextCreateCopyHint, Environment.NewLine);
                }
                return hoverString;
            }
        }

        public string ScheduledTimeOfDepartureLabelHoverString
        {
            get
            {
                var hoverString = HoverStrings.FlightViewModel_STDLabelContent_Hover;
                if (!AreUniqueFieldsEnabled)
                {
                    hoverString = string.Format("{0}{3}{3}{1}{3}{3}{2}", HoverStrings.FieldIsLockedDueToFlightDispatchedLabelHoverText, hoverString,
                        HoverStrings.FieldIsLockedLabelHoverTextCreateCopyHint, Environment.NewLine);
                }
                return hoverString;
            }
        }

        public string DepartureAirportLabelHoverString
        {
            get
            {
                var hoverString = HoverStrings.FlightViewModel_ADEPLabelContent_Hover;
                if (!AreUniqueFieldsEnabled)
                {
                    hoverString = string.Format("{0}{3}{3}{1}{3}{3}{2}", HoverStrings.FieldIsLockedDueToFlightDispatchedLabelHoverText, hoverString,
                        HoverStrings.FieldIsLockedLabelHoverTextCreateCopyHint, Environment.NewLine);
                }
                return hoverString;
            }
        }

        public string DestinationAirportLabelHoverString
        {
            get
            {
                var hoverString = HoverStrings.FlightViewModel_DESTLabelContent_Hover;
                if (!AreUniqueFieldsEnabled)
                {
                    hoverString = string.Format("{0}{3}{3}{1}{3}{3}{2}", HoverStrings.FieldIsLockedDueToFlightDispatchedLabelHoverText, hoverString,
                        HoverStrings.FieldIsLockedLabelHoverTextCreateCopyHint, Environment.NewLine);
                }
                return hoverString;
            }
        }

        /// <summary>
        /// The route selectors for the alternates are enabled only once the matching alternate
        /// airport (ALT1, ALT2 or DALT) is set.
        /// </summary>
        public bool EnableRouteSelectorRouteToAlternate1
        {
            get
            {
                return ALT1 != null;
            }
        }

        public bool EnableRouteSelectorRouteToAlternate2
        {
            get
            {
                return ALT2 != null;
            }
        }

        public bool EnableRouteSelectorRouteToDepartureAlternate
        {
            get
            {
                return DALT != null;
            }
        }

        /// <summary>
        /// Main route, held by FlightDataController; the setter stores and notifies only when the
        /// new value differs under the != operator.
        /// </summary>
        public EFlightRoute SelectedRoute
        {
            get
            {
                return FlightDataController.SelectedRoute;
            }
            set
            {
                if (FlightDataController.SelectedRoute != value)
                {
                    FlightDataController.SelectedRoute = value;
                    RaisePropertyChanged(() => SelectedRoute);
                }
            }
        }

        /// <summary>
        /// ATC route shown for the flight. The calculated route from the flight log wins when it
        /// exists and the flight is not set to file its specified routing; otherwise the flight
        /// specification builds it from the selected route.
        /// </summary>
        public string ATCRoute
        {
            get
            {
                if (FlightDataController.FlightLog != null && !string.IsNullOrEmpty(FlightDataController.FlightLog.CalculatedATCRoute) &&
                    !FlightDataController.FlightSpec.UseSpecifiedATCRoutingForFiling)
                {
                    return FlightDataController.FlightLog.CalculatedATCRoute;
                }

                // Falls back to an empty string when there is no specification, no selected route,
                // or that route has no ATC route.
                var flightSpec = FlightDataController.FlightSpec;
                if (flightSpec == null || SelectedRoute == null || SelectedRoute.ATCRoute == null)
                {
                    return string.Empty;
                }

                return flightSpec.GetATCRoute(SelectedRoute, flightSpec.UseSpecifiedATCRoutingForFiling);
            }
        }

        public EFlightRoute SelectedRouteToAlternate1
        {
            get
            {
                return FlightDataController.SelectedRouteToAlternate1;
            }
            set
            {
                if (FlightDataController.SelectedRouteToAlternate1 != value)
                {
                    FlightDataController.SelectedRouteToAlternate1 = value;
                    RaisePropertyChanged(() => SelectedRouteToAlternate1);
                }
            }
        }

        /// <summary>
        /// Unlike ATCRoute, the alternate routes show the selected route's ATCRoute text directly,
        /// or an empty string when either is missing.
        /// </summary>
        public string ALT1ATCRoute
        {
            get
            {
                if (SelectedRouteToAlternate1 == null || SelectedRouteToAlternate1.ATCRoute == null)
                {
                    return string.Empty;
                }

                return SelectedRouteToAlternate1.ATCRoute;
            }
        }

        /// <summary>
        /// The alternate 2 and departure alternate route properties use the same change check and
        /// write-through as SelectedRoute.
        /// </summary>
        public EFlightRoute SelectedRouteToAlternate2
        {
            get
            {
                return FlightDataController.SelectedRouteToAlternate2;
            }
            set
            {
                if (FlightDataController.SelectedRouteToAlternate2 != value)
                {
                    FlightDataController.SelectedRouteToAlternate2 = value;
                    RaisePropertyChanged(() => SelectedRouteToAlternate2);
                }
            }
        }

        public string ALT2ATCRoute
        {
            get
            {
                if (SelectedRouteToAlternate2 == null || SelectedRouteToAlternate2.ATCRoute == null)
                {
                    return string.Empty;
                }

                return SelectedRouteToAlternate2.ATCRoute;
            }
        }

        public EFlightRoute SelectedRouteToDepartureAlternate
        {
            get
            {
                return FlightDataController.SelectedRouteToDAlternate;
            }
            set
            {
                if (FlightDataController.SelectedRouteToDAlternate != value)
                {
                    FlightDataController.SelectedRouteToDAlternate = value;
                    RaisePropertyChanged(() => SelectedRouteToDepartureAlternate);
                }
            }
        }

        public string DALTATCRoute
        {
            get
            {
                if (SelectedRouteToDepartureAlternate == null || SelectedRouteToDepartureAlternate.ATCRoute == null)
                {
                    return string.Empty;
                }

                return SelectedRouteToDepartureAlternate.ATCRoute;
            }
        }

        public bool JAASelected { get; set; }
        public bool FAASelected { get; set; }
        public bool ETPSelected { get; set; }
        public void LoadFlight()
        {
        }
        /// <summary>
        /// A draft calculation is allowed exactly when IsFlightValid passes.
        /// </summary>
        private bool CanPerformDraftCalculation
        {
            get { return IsFlightValid(); }
        }

        /// <summary>
        /// Opens the ETP/ETOPS airport selector window by setting its show flag on the selector
        /// view model.
        /// </summary>
        public void LaunchEropsEtopsAlts()
        {
            ETPETOPSAirportSelectorViewModel.ShowETPETOPSAirportSelectorWindow = true;
        }


        public void LaunchRiskAssessment()
        {
        }

        /// <summary>
        /// For a PDP planning flight, preselects the first alternate as the PDP airport when none
        /// has been chosen yet. Returns at once when the controller or its flight specification is
        /// missing.
        /// </summary>
        public void LaunchPDPPlanning()
        {
            if (FlightDataController?.FlightSpec == null)
                return;
            
            if (this.FlightDataController.FlightSpec.IsPDPPlanningFlight)
            {
                var toAlt1Spec = this.FlightDataController.FlightSpec;                
                var alt1 = toAlt1Spec.ALT1 as EAirport;
                // Needs ALT1 to be an EAirport and a route view model to exist; an existing PDP
                // en-route alternate is never overwritten.
                if(toAlt1Spec.PDPEnrouteAlternateAirport == null && alt1!=null && this.RouteViewModel!=null)
                {
                    this.RouteViewModel.SelectedPDPAirport = ConvertSingleAirportToAirportDisplayItem(toAlt1Spec.User, alt1, FlightDataController.Aircraft);
                }
            }
        }

        /// <summary>
        /// Decides whether the ETOPS alternate selector can open. Checks run in order: missing spec
        /// or reclearance, single-engine report aircraft, and missing departure or destination all
        /// give false; otherwise the MEL setting decides, with true as the default.
        /// </summary>
        public bool DoLaunchEropsEtopsAltsCanExecute()
        {
            var defaultMelspecReturnValue = true;

            if (FlightDataController == null || FlightDataController.FlightSpec == null ||
                FlightDataController.FlightSpec.IsReclearenceFlight)
            {
                return false;
            }

            // An EtopsAllowed value on the MEL specification replaces the default, but the later
            // checks can still return false.
            if (FlightDataController.FlightSpec.MelSpecification != null && FlightDataController.FlightSpec.MelSpecification.EtopsAllowed != null)
            {
                defaultMelspecReturnValue = FlightDataController.FlightSpec.MelSpecification.EtopsAllowed.Value.Value;
            }

            if (FlightDataController.FlightSpec.Aircraft != null && FlightDataController.FlightSpec.Aircraft.ShouldPrintSingleEngineOpsReport)
            {
                return false;
            }
            if(this.FlightDataController.FlightSpec.DepartureAirport == null || this.FlightDataController.FlightSpec.DestinationAirport == null)
            {
                return false;
            }

            return defaultMelspecReturnValue;
        }

        /// <summary>
        /// PDP planning is blocked only for reclearance flights; a missing controller or
        /// specification still allows it, because the null-conditional comparison then yields
        /// false.
        /// </summary>
        public bool DoLaunchPDPPlanningCanExecute()
        {
            if (FlightDataController?.FlightSpec?.IsReclearenceFlight == true)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Risk assessment needs a flight that is neither local nor a reclearance, has a route, and
        /// has a user and password configured for the flight's user.
        /// </summary>
        public bool DoLaunchRiskAssessment_CanExecute()
        {
            if (FlightDataController?.FlightSpec == null)
                return false;

            // The configuration for the flight's user is looked up twice, once for each credential
            // field.
            string user = ConfigurationHelper.GetConfiguration(FlightDataController.FlightSpec.User).RiskAssessment.User;
            string password = ConfigurationHelper.GetConfiguration(FlightDataController.FlightSpec.User).RiskAssessment.Password;

            return (!FlightDataController.FlightSpec.IsLocalFlight) && (!FlightDataController.FlightSpec.IsReclearenceFlight) && 
                (!string.IsNullOrEmpty(user)) && (!string.IsNullOrEmpty(password)) && (FlightDataController.FlightSpec.FlightRoute != null);
        }

        /// <summary>
        /// Mass unit of the aircraft type when one is set; any missing link in Aircraft, Type or
        /// WeightUnit falls back to the static default.
        /// </summary>
        protected IMassUnit getACMassUnit()
        {
            if (Aircraft?.Type?.WeightUnit != null)
                return Aircraft.Type.WeightUnit;
            else
                return s_DefaultMassUnit;
        }

        /// <summary>
        /// Always returns the static default length unit, so every distance shown here uses it.
        /// </summary>
        protected ILengthUnit getDistanceUnit()
        {
            return s_DefaultLengthUnit;
        }

        /// <summary>
        /// Converts a length into the display unit and rounds it to a whole number with Math.Round,
        /// whose default midpoint rule rounds to even. For example, 1234.6 becomes 1235 and 1234.5
        /// becomes 1234.
        /// </summary>
        protected ASLength formatDistance(ASLength length)
        {
            if (length == null)
                return null;

            return ASLength.Create(getDistanceUnit(), Math.Round(length.In(getDistanceUnit(), 0)));
        }

        /// <summary>
        /// Crew properties are computed from the controller and aircraft state, so this raises all
        /// four together after crew data changes.
        /// </summary>
        protected void raiseCrewChanges()
        {
            RaisePropertyChanged(() => PIC);
            RaisePropertyChanged(() => FO);
            RaisePropertyChanged(() => CAList);
            RaisePropertyChanged(() => ACMList);
        }

        /// <summary>
        /// Refreshes every fuel figure and the fuel visibility flags in one pass, for use after a
        /// change that can affect several of them.
        /// </summary>
        protected void raiseFuelPropertyChanges()
        {
            RaisePropertyChanged(() => AircraftTaxiFuel);
            RaisePropertyChanged(() => AircraftActualFuel);
            RaisePropertyChanged(() => AircraftBallastFuel);
            RaisePropertyChanged(() => AircraftAdditionalFuel);
            RaisePropertyChanged(() => AircraftAlternate1Fuel);
            RaisePropertyChanged(() => AircraftAlternate2Fuel);
            RaisePropertyChanged(() => AircraftContingencyFuel);
            RaisePropertyChanged(() => AircraftExtraFuel);
            RaisePropertyChanged(() => AircraftDestFuel);
            RaisePropertyChanged(() => AircraftHoldingFuel);
            RaisePropertyChanged(() => AircraftHoldingFuelVisible);
            RaisePropertyChanged(() => AircraftFinalReserveFuel);
            RaisePropertyChanged(() => AircraftMinimumRequiredFuel);
            RaisePropertyChanged(() => AircraftTripFuel);
            RaisePropertyChanged(() => AircraftCompanyFuel);
            RaisePropertyChanged(() => AircraftCompanyFuelTime);
            RaisePropertyChanged(() => AircraftCompanyFuelVisible);
        }

        /// <summary>
        /// Refreshes the dry operating mass and the derived aircraft masses together.
        /// </summary>
        protected void RaiseMassPropertyChanges()
        {
            RaisePropertyChanged(() => DryOperatingMass);
            RaisePropertyChanged(() => AircraftZeroFuelMass);
            RaisePropertyChanged(() => AircraftTrafficLoad);
            RaisePropertyChanged(() => AircraftTakeOffMass);
            RaisePropertyChanged(() => AircraftLandingMass);
            RaisePropertyChanged(() => AircraftRampMass);
        }
    }
}
