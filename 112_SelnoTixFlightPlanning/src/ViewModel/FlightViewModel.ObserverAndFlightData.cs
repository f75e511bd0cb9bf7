/*
 * Connects the flight planning view model to its flight data controller, the airport weather
 * manager and the messenger, and turns their notifications into UI updates. When the flight
 * specification or flight log changes, Update raises property-changed notifications, refreshes
 * dependent view models and PDF file names, and reloads preview items. Most flight, time, fuel and
 * mass values are read straight from FlightDataController, so they are only valid while that
 * controller exists. The flight level popup state is set by ShowPopupChangeFlightLevel and
 * consumed by the confirm or cancel command. OnClose undoes the subscriptions and registrations,
 * releases child view models and controls, and disposes the controller.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanning.View;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using SelnoTix.Controller.DataController;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanning.EventArguments;
using SelnoTix.FlightPlanning.Enums;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using ConfigurationUtilities;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility;
using Microsoft.SqlServer.Types;
using GlobalSuppressions = System.Diagnostics.CodeAnalysis.SuppressMessageAttribute;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using ASInterfaces.UserInterfaces;
using RelayCommand = GalaSoft.MvvmLight.Command.RelayCommand;

namespace SelnoTix.FlightPlanning.ViewModel
{
	public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, SelnoTix.FlightPlanningViewBaseClasses.Interface.IGuideEnabledViewModel
	{
		/// <summary>
		/// Sets up the messenger registrations and observer subscriptions. The crew registration
		/// uses the LocalCrewChangedMessage Type object as the recipient key, and OnClose
		/// unregisters with that same key and delegate, so the two calls must stay matched.
		/// </summary>
		private void InitializeMessages()
		{
			Messenger.Default.Register<IMessage>(
				typeof(SelnoTix.FlightPlanningViewBaseClasses.Messages.LocalCrewChangedMessage),
				ChangeCrewNotified);
			/// Register this view to see changes of the guide.
			Messenger.Default.Register<SelnoTix.FlightPlanningViewBaseClasses.Messages.NextPageMessage>(this, nextPage);

			// Update filters incoming events itself and handles only the specification-changed,
			// log-changed and weather events.
			FlightDataController.Subscribe(this, null, true);
			// Weather events go to updateAirportWeatherData in Update; OnClose removes this
			// subscription through AirportWeatherManagerInstance.
			AirportWeatherManagerInstance.Subscribe(this, AirportWeatherManager.NewWXDataAvailable, false);
		}

		private void nextPage(SelnoTix.FlightPlanningViewBaseClasses.Interface.IMessage message)
		{
			// The cast throws InvalidCastException if message.Data is not a GuideItemTypes value.
			SelnoTix.FlightPlanningViewBaseClasses.Enums.GuideItemTypes viewType = (SelnoTix.FlightPlanningViewBaseClasses.Enums.GuideItemTypes)message.Data;
		}

		#region Properties

		public bool PopupChangeFlightLevelVisible
		{
			get { return this._popupChangeFlightLevelVisible; }
			// MvvmLight's Set raises PropertyChanged only when the new value differs from the
			// stored one.
			set { this.Set(() => this.PopupChangeFlightLevelVisible, ref this._popupChangeFlightLevelVisible, value); }
		}

		public int PopupChangeFlightLevel_FlightLevelValue
		{
			get { return this._popupChangeFlightLevel_FlightLevelValue; }
			set { this.Set(() => this.PopupChangeFlightLevel_FlightLevelValue, ref this._popupChangeFlightLevel_FlightLevelValue, value); }
		}

		/// <summary>
		/// Handles a request to open the flight level popup. e must be a
		/// ShowPopupChangeFlightLevel_EventArgs, or the cast throws. The arguments are kept so the
		/// confirm command knows which route and route view model to update. The value is seeded
		/// from the route's current flight level before the popup is shown, so the popup opens with
		/// that level.
		/// </summary>
		private void ShowPopupChangeFlightLevel(object sender, EventArgs e)
		{
			ShowPopupChangeFlightLevel_EventArgs arguments = (ShowPopupChangeFlightLevel_EventArgs)e;

			this._ShowPopupChangeFlightLevel_arguments = arguments;
			this.PopupChangeFlightLevel_FlightLevelValue = this._ShowPopupChangeFlightLevel_arguments.Route.FlightLevel;
			this.PopupChangeFlightLevelVisible = true;
		}

		public RelayCommand CommandPopupChangeFlightLevelCancel
		{
			get
			{
				// Every read of this property builds a new RelayCommand; the same applies to the
				// confirm command.
				return new RelayCommand(CommandPopupChangeFlightLevelCancel_Execute, CommandPopupChangeFlightLevelCancel_CanExecute);
			}
		}

		private bool CommandPopupChangeFlightLevelCancel_CanExecute()
		{
			return true;
		}

		/// <summary>
		/// Resets the popup: hides it, zeroes the entered level and drops the stored route
		/// arguments.
		/// </summary>
		private void CommandPopupChangeFlightLevelCancel_Execute()
		{
			this.PopupChangeFlightLevelVisible = false;
			this.PopupChangeFlightLevel_FlightLevelValue = 0;
			this._ShowPopupChangeFlightLevel_arguments = null;
		}

		public RelayCommand CommandPopupChangeFlightLevelConfirm
		{
			get
			{
				return new RelayCommand(CommandPopupChangeFlightLevelConfirm_Execute, CommandPopupChangeFlightLevelConfirm_CanExecute);
			}
		}

		private bool CommandPopupChangeFlightLevelConfirm_CanExecute()
		{
			return true;
		}

		/// <summary>
		/// Applies the entered level to the route stored by ShowPopupChangeFlightLevel, then zeroes
		/// the value and hides the popup. Unlike cancel, it leaves the stored arguments in place;
		/// the next ShowPopupChangeFlightLevel overwrites them.
		/// </summary>
		private void CommandPopupChangeFlightLevelConfirm_Execute()
		{
			this._ShowPopupChangeFlightLevel_arguments.RouteViewModel.SetFlighLevel(this.PopupChangeFlightLevel_FlightLevelValue, this._ShowPopupChangeFlightLevel_arguments.Route);

			this.PopupChangeFlightLevel_FlightLevelValue = 0;
			this.PopupChangeFlightLevelVisible = false;
		}

		#region IdataErrorInfo Members

		/// <summary>
		/// Gets the error message of the flight specification.
		/// </summary>
		/// <returns>The error message of the flight specification.</returns>
		string System.ComponentModel.IDataErrorInfo.Error
		{
			// Returns null when there is no controller. Otherwise it delegates to the flight
			// specification, and the cast requires FlightSpec to implement IDataErrorInfo.
			get { return this.FlightDataController == null ? null : ((IDataErrorInfo)this.FlightDataController.FlightSpec).Error; }
		}

		/// <summary>
		/// Gets the validation error message for a specified property.
		/// </summary>
		string System.ComponentModel.IDataErrorInfo.this[string propertyName]
		{
			get
			{
				// Per-property validation is delegated to the flight specification, and null is
				// returned once the controller is gone.
				if (this.FlightDataController == null)
					return null;
				else
				{
					string errorMessage = ((IDataErrorInfo)this.FlightDataController.FlightSpec)[propertyName];
					// After each property is validated, WPF is asked to re-query CanExecute, so
					// command buttons reflect the new validation state.
					CommandManager.InvalidateRequerySuggested();
					return errorMessage;
				}

			}
		}
		#endregion IdataErrorInfo Members

		#endregion Properties

		/// <summary>
		/// Tears the view model down. Unsubscribing from the controller comes first so no Update
		/// arrives during teardown. Then bindings are cleared on the hosted controls, child view
		/// models are closed or disposed, collections are emptied, and calculations are stopped
		/// before the controller is disposed. Everything is inside one try block, so an exception
		/// at any step skips all later steps and is only logged as a warning.
		/// </summary>
		public override void OnClose()
		{
			try
			{
				this.FlightDataController?.DeattachFlightSpecChanged();
				this.FlightDataController?.Unsubscribe(this, null);

				RemoveEventHandling();

				if (this.FuelControl != null)
				{
					// Clearing the bindings detaches each control from this view model before the
					// reference is dropped.
					BindingOperations.ClearAllBindings(this.FuelControl);
					this.FuelControl = null;
				}

				if (this.RouteControl != null)
				{
					BindingOperations.ClearAllBindings(this.RouteControl);
					this.RouteControl = null;
				}

				if (this.MassAndBalanceControl != null)
				{
					BindingOperations.ClearAllBindings(this.MassAndBalanceControl);
					this.MassAndBalanceControl = null;
				}

				if (this.CrewControl != null)
				{
					BindingOperations.ClearAllBindings(this.CrewControl);
					this.CrewControl = null;
				}

				if (this.DispatchControl != null)
				{
					BindingOperations.ClearAllBindings(this.DispatchControl);
					this.DispatchControl = null;
				}

				if (this.BorderIntersectionControl != null)
				{
					BindingOperations.ClearAllBindings(this.BorderIntersectionControl);
					this.BorderIntersectionControl = null;
				}
				base.OnClose();

				// The summary zoom is saved after base.OnClose has run.
				saveCurrentSummaryZoom();

				Messenger.Default.Unregister<IMessage>(typeof(SelnoTix.FlightPlanningViewBaseClasses.Messages.LocalCrewChangedMessage), ChangeCrewNotified);
				// Removes all remaining registrations of this instance, including the
				// NextPageMessage handler.
				Messenger.Default.Unregister(this);

				if (m_FlightPlanningCommonCommands != null)
				{
					m_FlightPlanningCommonCommands.Clean();
					m_FlightPlanningCommonCommands = null;
				}

				if (m_GeneralWarningDialogViewModel != null)
				{
					m_GeneralWarningDialogViewModel.Dispose();
					m_GeneralWarningDialogViewModel = null;
				}

				if (this.GuideViewModel != null)
				{
					this.GuideViewModel.Dispose();
					this.GuideViewModel = null;
				}

				if (this.FuelViewModel != null)
				{
					this.FuelViewModel.OnClose();
					this.FuelViewModel = null;
				}

				if (this.BannerViewModel != null)
				{
					this.BannerViewModel.OnClose();
					this.BannerViewModel = null;
				}

				if (this.DispatchViewModel != null)
				{
					this.DispatchViewModel.OnClose();
					this.DispatchViewModel = null;
				}

				if (this.ATCViewModel != null)
				{
					this.ATCViewModel.OnClose();
					this.ATCViewModel = null;
				}

				if (this.FlightEnvelopeViewModel != null)
				{
					this.FlightEnvelopeViewModel.OnClose();
					this.FlightEnvelopeViewModel = null;
				}

				if (m_flightCrewViewModel != null)
				{
					m_flightCrewViewModel.OnClose();
					m_flightCrewViewModel = null;
				}

				if (this.RouteViewModel != null)
				{
					this.RouteViewModel.OnClose();
					this.RouteViewModel = null;
				}

				if (this.RunwayAnalysisViewModel != null)
				{
					this.RunwayAnalysisViewModel.OnClose();
					this.RunwayAnalysisViewModel = null;
				}

				if (m_borderIntersectionViewModel != null)
				{
					m_borderIntersectionViewModel.Cleanup();
					m_borderIntersectionViewModel = null;
				}

				if (this.m_adepairports != null)
				{
					this.m_adepairports.Clear();
					this.m_adepairports = null;
				}
				if (this.m_alt1Airports != null)
				{
					this.m_alt1Airports.Clear();
					this.m_alt1Airports = null;
				}
				if (this.m_destairports != null)
				{
					this.m_destairports.Clear();
					this.m_destairports = null;
				}
				if (this.m_alt2airports != null)
				{
					this.m_alt2airports.Clear();
					this.m_alt2airports = null;
				}
				if (this.m_daltairports != null)
				{
					this.m_daltairports.Clear();
					this.m_daltairports = null;
				}

				if (this.WindOptions != null)
				{
					this.WindOptions.Clear();
					this.WindOptions = null;
				}

				this.m_StatusMenuButtonImage = null;

				// Removes the weather subscription made in InitializeMessages.
				AirportWeatherManagerInstance?.Unsubscribe(this, null);

				if (this.FlightDataController != null)
				{
					// Gufi is read from the flight specification before the controller is disposed
					// and set to null, because both cleanup calls need it to identify this
					// module's calculations.
					this.FlightDataController.StopAllCalculations();

					ASLoadHelper.AbortAllCalculationsFromModule(this.FlightDataController.FlightSpec.Gufi);
					PPSEXECalculationManagerLocator.PPSEXECalculationManager.RemoveAllCalculationsCreatedByModule(this.FlightDataController.FlightSpec.Gufi);

					this.FlightDataController.Dispose();
				}

				this.FlightDataController = null;
				this.RibbonItems = null;
				this.m_RouteRibbonGroup = null;
				this.m_DraftFlightStatusIcons = null;
				this.m_mainGroup = null;
				this.CrewControl = null;
			}
			catch (Exception ex)
			{
				m_log.Warning("Unhandled exception on closing flight planning", ex);
			}
		}

		public override Boolean PreviewClose()
		{
			// Returns false in every case.
			return false;
		}

		/// <summary>
		/// Returns null when flightSpec is null or either the departure or destination identifier
		/// is null or empty. Otherwise it returns the specification's default file name. For
		/// example, with a departure set but no destination airport, the result is null and Update
		/// leaves the existing PDF file names unchanged.
		/// </summary>
		private string CreatePDFSaveFileName(EFlightSpecification flightSpec)
		{
			string fileName = null;
			if (flightSpec != null)
			{
				if (string.IsNullOrEmpty(flightSpec.DepartureAirport?.Identifier) || string.IsNullOrEmpty(flightSpec.DestinationAirport?.Identifier))
				{
					return null;
				}
				fileName = flightSpec.CreateDefaultFilename();
			}
			return fileName;
		}

		#region IObserver members
		/// <summary>
		/// Observer callback. It returns true on every path and does nothing while Flight is null,
		/// which covers both a missing controller and a missing specification. Events are matched
		/// with Equals against the controller's two change events and the weather event; any other
		/// event is ignored.
		/// </summary>
		public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
		{
			if (Flight == null)
			{
				return true;
			}

			if (raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
			{
				// Re-raises the bound properties that depend on the specification before the
				// dependent view models are updated.
				raiseFlightSpecChanged(raisedEvent, args);

				this.RaisePropertyChanged(() => CanPerformDraftCalculation);
				/// Updates different dependant viewmodels as they depend on the FlightSpecifiction.
				var flightSpec = this.FlightDataController?.FlightSpec;

				if (flightSpec != null)
				{
					this.RunwayAnalysisViewModel?.Update(flightSpec);
					// The specification's flight rules are recomputed before the route view model
					// updates the rules on its routes.
					flightSpec.UpdateFlightRules();
				}
				RouteViewModel.UpdateFlightRulesOnRoutes();

				if (this.FlightLog != null)
				{
					// On a specification change the map preview is refreshed only when a flight
					// log exists; the log-changed branch refreshes it unconditionally.
					PreviewItem_Map?.RefreshContent.Invoke();
				}

				/// PDF Save File name calculation.
				var fileName = CreatePDFSaveFileName(flightSpec);
				// The new file name is pushed to the seven document view models only when one
				// could be built; otherwise each keeps its previous name.
				if (!string.IsNullOrEmpty(fileName))
				{
					this.DispatchViewModel.RefreshPDFSaveFileName(fileName);
					this.WXViewModel.RefreshPDFSaveFileName(fileName);
					this.NOTAMSViewModel.RefreshPDFSaveFileName(fileName);
					this.DefaultRsChartsViewModel.RefreshPDFSaveFileName(fileName);
					this.ATCViewModel.RefreshPDFSaveFileName(fileName);
					this.RiskAssessmentViewModel.RefreshPDFSaveFileName(fileName);
					this.SingleEngineOpsViewModel.RefreshPDFSaveFileName(fileName);
				}

				// Each preview item is refreshed only if it has been created, because of the
				// null-conditional invoke.
				PreviewItem_FlightLog?.RefreshContent.Invoke();
				PreviewItem_WX?.RefreshContent.Invoke();
				PreviewItem_Notams?.RefreshContent.Invoke();
				PreviewItem_DefaultRsCharts?.RefreshContent.Invoke();
				PreviewItem_ATC?.RefreshContent.Invoke();
				PreviewItem_Envelope?.RefreshContent.Invoke();
				PreviewItem_RiskAssessment?.RefreshContent.Invoke();
				PreviewItem_SingleEngineOps?.RefreshContent.Invoke();
				PreviewItem_FlightMessageLog?.RefreshContent.Invoke();
			}
			else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent))
			{
				// A flight log change re-raises the log-dependent properties and refreshes every
				// preview, including the map.
				raiseFlightLogChanged(raisedEvent, args);
				PreviewItem_Map?.RefreshContent.Invoke();
				PreviewItem_FlightLog?.RefreshContent.Invoke();
				PreviewItem_WX?.RefreshContent.Invoke();
				PreviewItem_Notams?.RefreshContent.Invoke();
				PreviewItem_DefaultRsCharts?.RefreshContent.Invoke();
				PreviewItem_ATC?.RefreshContent.Invoke();
				PreviewItem_Envelope?.RefreshContent.Invoke();
				PreviewItem_RiskAssessment?.RefreshContent.Invoke();
				PreviewItem_SingleEngineOps?.RefreshContent.Invoke();
				PreviewItem_FlightMessageLog?.RefreshContent.Invoke();					
			}
			else if (raisedEvent.Equals(AirportWeatherManager.NewWXDataAvailable))
			{
				updateAirportWeatherData();
			}

			return true;
		}

		public void OnExceptionoccurred(ASException ex)
		{
		}
		#endregion

		#region IOrbserver implementation
		/// <summary>
		/// Ignores the message content and re-raises the four crew properties so their bindings
		/// read the current crew again.
		/// </summary>
		public void ChangeCrewNotified(IMessage msg) 
		{
			this.RaisePropertyChanged(() => this.PIC);
			this.RaisePropertyChanged(() => this.FO);
			this.RaisePropertyChanged(() => this.CAList);
			this.RaisePropertyChanged(() => this.ACMList);
		}
		#endregion IOrbserver implementation


		#region IObserver

		public void OnCompleted()
		{
			// OnCompleted not needed in this implementation
		}

		public void OnError(Exception error)
		{
			// OnError not needed in this implementation
		}

		public void OnNext(Tuple<IEvent, ISubject> value)
		{
			// Forwards to Update with the tuple's items swapped into source and event order and
			// with args left null; the boolean result is discarded.
			Update(value.Item2, value.Item1);
		}
		#endregion IObserver

		#region Flight and Log changes

		/// <summary>
		/// The specification path passes (true, false) to the aircraft, route, time and winds
		/// helpers, while the log path passes (false, true). Only this path also raises
		/// SelectedFlightRules, the crew properties and Flight.
		/// </summary>
		private void raiseFlightSpecChanged(IEvent raisedEvent, EventArgs args)
		{
			this.RaisePropertyChanged(() => this.SelectedFlightRules);
			raiseFuelPropertyChanges();
			RaiseMassPropertyChanges();
			raiseAircraftPropertyChanges(true, false);
			raiseRoutePropertyChanges(true, false);
			raiseTimePropertyChanges(true, false);
			raiseWindsPropertyChanges(true, false);
			raiseCrewChanges();
			raiseTakeOffMassLimitPropertyChanges();
			raiseLandingMassLimitPropertyChanges();
			this.RaisePropertyChanged(() => this.Flight);

			// BeginInvoke queues the CanExecuteChanged call on the UI dispatcher, so it runs on
			// the UI thread after this method returns, whichever thread delivered the
			// notification.
			DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
			{
				this.CreateRWATLRCommand.RaiseCanExecuteChanged();
			}));
		}

		private void raiseFlightLogChanged(IEvent raisedEvent, EventArgs args)
		{
			raiseAircraftPropertyChanges(false, true);
			raiseRoutePropertyChanges(false, true);
			raiseFuelPropertyChanges();
			RaiseMassPropertyChanges();
			raiseTimePropertyChanges(false, true);
			raiseWindsPropertyChanges(false, true);
			raiseTakeOffMassLimitPropertyChanges();
			raiseLandingMassLimitPropertyChanges();

			// Both command states are re-evaluated on the UI thread, asynchronously.
			DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
			{
				this.LaunchAirportInfoCommand.RaiseCanExecuteChanged();
				this.CreateNextLegCommand.RaiseCanExecuteChanged();
			}));
#pragma warning disable CS0252 // Possible unintended reference comparison; left hand side needs cast
			// Flight levels are refreshed only when an aircraft is selected.
			if (this.FlightDataController.Aircraft != null)
			{
				this.RefreshFlightLevels();
			}
#pragma warning restore CS0252 // Possible unintended reference comparison; left hand side needs cast
		}
		#endregion Flight and Log changes

		#region Generic ViewModel Public Members
		/// <summary>
		/// The account properties read through the controller's User, so they need a live
		/// controller and a current account.
		/// </summary>
		protected IUser user => FlightDataController.User;

		public String AccountName
		{
			get
			{
				return user.CurrentAccount.Name;
			}
		}

		public String ICAOId
		{
			get
			{
				return user.CurrentAccount.ICAO_ID;
			}
		}

		public String AccountNameAndICAOId
		{
			get
			{
				// For example, Name "Ops" and ICAO_ID "OPSX" give "Ops (OPSX)".
				return String.Format("{0} ({1})", this.AccountName, this.ICAOId);
			}
		}

		#endregion Generic ViewModel Public Members

		#region HeaderInfo
		public EFlightSpecification Flight
		{
			// Returns null once the controller is gone.
			get
			{
				return this.FlightDataController?.FlightSpec;
			}
			set
			{
				// The specification is written and Flight is raised only when != reports a
				// different value.
				if (this.FlightDataController.FlightSpec != value)
				{
					this.FlightDataController.FlightSpec = value;
					this.RaisePropertyChanged(() => this.Flight);
				}
			}
		}

		private bool FlightWasCloneOfUploadedToCrewbriefing
		{
			get
			{
				var result = false;
				if (Flight != null)
				{
					result = Flight.WasCloneOfUploadedToCrewbriefing;
				}
				return result;
			}
		}

		public bool FlightWasUploadedToCrewbriefing
		{
			get
			{
				var result = false;
				if (Flight != null)
				{
					result = Flight.WasUploadedToCrewbriefing;
				}
				return result;
			}
		}

		public bool ShowUploadedToCrewbriefingFlightlevel
		{
			get
			{
				var result = false;
				// True when the flight either was uploaded or is a clone of an uploaded flight;
				// both flags read false when there is no flight.
				if (FlightWasCloneOfUploadedToCrewbriefing || FlightWasUploadedToCrewbriefing)
				{
					result = true;
				}
				return result;
			}
		}
		#endregion HeaderInfo

		#region RouteInfo
		/// <summary>
		/// FlightLog is null-safe; the time properties below dereference the controller directly.
		/// </summary>
		public IFlightLog FlightLog => this.FlightDataController?.FlightLog;

		public TimeSpan? FlightTaxiTime => this.FlightDataController.FlightTaxiTime;

		public TimeSpan FlightDestinationTime => this.FlightDataController.FlightDestinationTime;

		public TimeSpan FlightAlternate1Time => this.FlightDataController.FlightAlternate1Time;

		public TimeSpan FlightAlternate2Time => this.FlightDataController.FlightAlternate2Time;

		public TimeSpan FlightDepartureAlternateTime => this.FlightDataController.FlightDepartureAlternateTime;

		public TimeSpan FlightContingencyTime => this.FlightDataController.FlightContingencyTime;

		public TimeSpan FlightFinalReserveTime => this.FlightDataController.FlightFinalReserveTime;

		public TimeSpan FlightHoldingTime => this.FlightDataController.FlightHoldingTime;

		public TimeSpan FlightAdditionalTime => this.FlightDataController.FlightAdditionalTime;

		public TimeSpan FlightMinimumRequiredTime => this.FlightDataController.FlightMinimumRequiredTime;

		public TimeSpan FlightExtraTime => this.FlightDataController.FlightExtraTime;

		/// <summary>
		/// ZeroTime and ZeroMass expose zero values as bindable properties.
		/// </summary>
		public TimeSpan ZeroTime => default(TimeSpan);

		public TimeSpan FlightActualTime => this.FlightDataController.FlightActualTime;
		#endregion RouteInfo

		#region AircraftInfo
		public EAircraft Aircraft
		{
			get
			{
				return this.FlightDataController.Aircraft;
			}
			// Null values are ignored, and so is any value once the controller is gone.
			// Reselecting the same aircraft only builds the configuration list, and only if it
			// does not exist yet. A new aircraft is stored on the controller first so the steps
			// after it see it: the runway analysis and wind options are reset, the next-leg list
			// and flight rules are rebuilt, the zero fuel mass is reset to the aircraft's value,
			// and the configuration list is rebuilt from the aircraft type.
			set
			{
				if (value == null)
				{
					return;
				}
				if (this.FlightDataController == null)
				{
					return;
				}
				if (Equals(this.FlightDataController.Aircraft, value))
				{
					if (this.aircraftConfigurationList == null)
					{
						this.aircraftConfigurationList = new ObservableCollection<EAircraftStructureProfile>(this.FlightDataController.AircraftType.ConfigurationList);
						this.RaisePropertyChanged(() => this.AircraftConfigurationList);
					}
					return;
				}
				this.FlightDataController.Aircraft = value;
				raiseAircraftPropertyChanges(true, true);
				ResetRunwayAnalysis();
				CheckWindOptions();
				this.FlightDataController.BuildFLTNextLegList();
				UpdateSelectedFlightRules();
				this.FlightDataController.SelectedZeroFuelMass = this.FlightDataController.AircraftZeroFuelMass;
				this.aircraftConfigurationList = new ObservableCollection<EAircraftStructureProfile>(this.FlightDataController.AircraftType.ConfigurationList);
				this.RaisePropertyChanged(() => this.AircraftConfigurationList);
			}
		}

		public ObservableCollection<EAircraft> AircraftList
		{
			get
			{
				// Each read copies the controller's list into a new collection, so edits to the
				// returned collection do not reach the controller.
				return new ObservableCollection<EAircraft>(this.FlightDataController.AircraftList);
			}
		}

		public ASLength AircraftMinRWYL
		{
			get
			{
				return GetMinimumRunwayLength(Aircraft?.Type);
			}
			set
			{
				m_AircraftMinRWYL = value;
			}
		}

        public IMassUnit DefaultUnit => this.getACMassUnit();
		#endregion AircraftInfo

		#region Fuel
		public ASMass AircraftTripFuel => this.FlightDataController.AircraftTripFuel;

		/// <summary>
		/// Corrects the value of the fuel total rounded to 100kg with ballast fuel. The value (Ballast Fuel) will be added to 100kg in DAT file. This value is correct when are used for loading.
		/// </summary>
		public ASMass AircraftTotalFuel => this.FlightDataController.AircraftTotalFuel - AircraftBallastFuel;

		public ASMass AircraftBallastFuel => this.FlightDataController.AircraftTotalBallastFuel;

		public Boolean AircraftUseBallastTank => this.FlightDataController.AircraftUseBallastTank;

		public ASMass AircraftActualFuel
		{
			get
			{
				return this.FlightDataController.AircraftActualFuel;
			}
			set
			{
				if (this.FlightDataController.AircraftActualFuel != value)
				{
					this.FlightDataController.AircraftActualFuel = value;
				}
			}
		}

		public ASMass AircraftActualFuelLimit => this.FlightDataController.AircraftActualFuelLimit;

		public ASMass AircraftMinimumRequiredFuel => this.FlightDataController.AircraftMinimumRequiredFuel;

		public ASMass AircraftContingencyFuel => this.FlightDataController.AircraftContingencyFuel;

		public ASMass AircraftTaxiFuel => this.FlightDataController.AircraftTaxiFuel;

		public ASMass AircraftDestFuel => this.FlightDataController.AircraftDestFuel;

		public ASMass AircraftAlternate1Fuel => this.FlightDataController.AircraftAlternate1Fuel;

		public ASMass AircraftAlternate2Fuel => this.FlightDataController.AircraftAlternate2Fuel;

		public ASMass AircraftDepartureAlternateFuel => this.FlightDataController.AircraftDepartureAlternateFuel;

		public Boolean AircraftHoldingFuelVisible => ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.HoldingFuelVisibleBool;

		public ASMass AircraftHoldingFuel => this.FlightDataController.AircraftHoldingFuel;

		public ASMass AircraftFinalReserveFuel => this.FlightDataController.AircraftFinalReserveFuel;

		public ASMass AircraftAdditionalFuel => this.FlightDataController.AircraftAdditionalFuel;

		public Boolean AircraftCompanyFuelVisible
		{
			get
			{
				var result = false;
				// True when the company fuel feature is either visible or editable; the
				// configuration is fetched once for each check.
				if (ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.CompanyFuelVisibleBool
					|| ConfigurationHelper.GetConfiguration(FlightDataController.User).Features.CompanyFuelEditableBool)
				{
					result = true;
				};
				return result;
			}
		}



		public ASMass AircraftCompanyFuel
		{
			get
			{
				// Without a flight log, company fuel is the mass from ASMass.Create() and company
				// time is TimeSpan.Zero.
				if (FlightDataController.FlightLog != null)
				{
					return this.FlightDataController.FlightLog.TripPackage.FuelPackage.CompanyFuel;
				}
				return ASMass.Create();
			}
		}

		public TimeSpan AircraftCompanyFuelTime
		{
			get
			{
				if (FlightDataController.FlightLog != null)
				{
					return this.FlightDataController.FlightLog.TripPackage.TimePackage.CompanyTime.AsTimeSpan();
				}
				return TimeSpan.Zero;
			}
		}

		public ASMass AircraftExtraFuel => this.FlightDataController.AircraftExtraFuel;
		#endregion Fuel

		public ASMass ZeroMass => ASMass.Zero;

		public ASMass AircraftTakeOffMass => this.FlightDataController.AircraftTakeOffMass;

		public ASMass TakeOffMassLimitStructural
		{
			get
			{
				// Falls back to zero in the aircraft's default mass unit when the controller, the
				// specification or the limit is missing.
				if(FlightDataController != null 
					&& FlightDataController.FlightSpec != null 
					&& FlightDataController.FlightSpec.TakeOffMassLimitStructural != null)
					{
					return FlightDataController.FlightSpec.TakeOffMassLimitStructural;
				}
				return ASMass.Create(0, DefaultUnit);
			}
		}

		public Boolean IsTakeOffMassLimitDriftdownVisible 
		{
			get 
			{ 
				return m_TakeOffMassLimitDriftdownVisible; 
			}
			// The setter raises PropertyChanged on every assignment, even when the value is
			// unchanged.
			set
			{
				m_TakeOffMassLimitDriftdownVisible = value;
				RaisePropertyChanged(() => this.IsTakeOffMassLimitDriftdownVisible);
			}
		}

		public ASMass TakeOffMassLimitDriftdown
		{
			// Each read also sets IsTakeOffMassLimitDriftdownVisible, which raises its change
			// notification: true when an en-route terrain limit exists, false otherwise. In the
			// false case a zero mass in the default unit is returned.
			get
			{
				if (FlightDataController != null
					&& FlightDataController.FlightSpec != null
					&& FlightDataController.FlightSpec.TakeOffMassLimitEnrouteTerrainAnalysis != null)
				{
					IsTakeOffMassLimitDriftdownVisible = true;
				}
				else
				{
					IsTakeOffMassLimitDriftdownVisible = false;
					return ASMass.Create(0.0, DefaultUnit);
				}
				return FlightDataController.FlightSpec.TakeOffMassLimitEnrouteTerrainAnalysis;
			}
		}
	}
}
