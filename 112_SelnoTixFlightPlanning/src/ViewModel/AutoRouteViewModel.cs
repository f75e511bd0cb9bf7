/*
 * Builds automatic routes from constraints the user sets in a panel: via and not-via navigation
 * points, avoided countries, avoided FIR expressions, a cost function and an OTS flag. The
 * constructor fills those lists from the controller's user settings and the flight's via/not-via
 * data, so the controller, its user and its flight specification must exist before construction.
 * Add and remove commands edit the observable lists bound to the view, and their can-execute
 * checks look at the current selection and, for some lists, at duplicates. GenerateRouteCommand
 * runs GenerateRoute on a worker thread, which calls GetAutoRoutes and gives the routes to the
 * parent model on the UI dispatcher. The outcome is then reported through RouteSucceeded,
 * StatusText and ShowStatus.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.Entity.AvoidCountry;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.RouteGeneration.Entities;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using Microsoft.SqlServer.Types;
using MvvmFoundation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlTypes;
using System.Linq;
using System.Windows;

namespace SelnoTix.FlightPlanning.ViewModel
{
	/// <summary>
	/// View Model that contains the logic for producing Auto Routes.
	/// </summary>
	public class AutoRouteViewModel : GalaSoft.MvvmLight.ViewModelBase
	{
		/// <summary>
		/// Backing field for ViaPoints; the constructor replaces this empty collection with one
		/// built from the flight's via data.
		/// </summary>
		private System.Collections.ObjectModel.ObservableCollection<ViaPointItem> m_ViaPoints = new ObservableCollection<ViaPointItem>();
		/// <summary>
		/// Backing field for NotViaPoints; the constructor replaces it in the same way with the
		/// flight's not-via data.
		/// </summary>
		private System.Collections.ObjectModel.ObservableCollection<ViaPointItem> m_NotViaPoints = new ObservableCollection<ViaPointItem>();
		private List<string> m_CostFunctionTypes;
		private string m_SelectedCostFunction;
		private string m_ViaPointFrom;
		private string m_ViaPointTo;
		private string m_ViaRoute;
		private string m_Tailnumber;
		private bool m_StayOverLand;
		private bool m_AvoidMOAs;
		private bool m_AvoidAllTFRs;
		private bool m_UseAggressiveSearch;
		private bool m_UseThoroughSearch;
		private bool m_IgnoreConstraints;
		private bool m_MustUseOTS;
		private ObservableCollection<string> m_AvoidAirspaces = new ObservableCollection<string>();
		/// <summary>
		/// Selection in the full country list; it is the source for AddCountryToAvoidListCommand.
		/// </summary>
		private ICountryDisplayItem _selectedCountryDisplayItem;
		/// <summary>
		/// Selection in the avoid list; it is the source for RemoveCountryFromAvoidListCommand.
		/// </summary>
		private ICountryDisplayItem _selectedCountryAvoid;
		/// <summary>
		/// Full list of selectable countries, loaded once in the constructor. Saved avoid codes are
		/// matched against it, so CountryAvoidList holds items taken from this list.
		/// </summary>
		public List<ICountryDisplayItem> StaticCountryList { get; set; }

		public ICountryDisplayItem SelectedCountryDisplayItem
		{
			get { return _selectedCountryDisplayItem; }
			set
			{
				// The MvvmLight Set helper assigns the field and raises PropertyChanged only when
				// the new value differs from the old one.
				Set(() => SelectedCountryDisplayItem, ref _selectedCountryDisplayItem, value);
			}
		}

		public ICountryDisplayItem SelectedCountryAvoid
		{
			get { return _selectedCountryAvoid; }
			set
			{
				Set(() => SelectedCountryAvoid, ref _selectedCountryAvoid, value);
			}
		}

		public ObservableCollection<ICountryDisplayItem> CountryAvoidList { get; set; }

		public SyncCommand RemoveCountryFromAvoidListCommand
		{
			// Builds a new SyncCommand on every read instead of caching one in a field, as the
			// RelayCommand properties further down do.
			get { return new SyncCommand(RemoveCountryFromAvoidListCommandExecute, RemoveCountryFromAvoidListCommandCanExecute); }
		}

		private bool RemoveCountryFromAvoidListCommandCanExecute()
		{
			// Removal needs a selected avoid entry that is still in CountryAvoidList. Contains
			// uses the default equality of the item type.
			if (SelectedCountryAvoid == null)
			{
				return false;
			}
			if (!CountryAvoidList.Contains(SelectedCountryAvoid))
			{
				return false;
			}
			return true;
		}

		private void RemoveCountryFromAvoidListCommandExecute()
		{
			CountryAvoidList.Remove(SelectedCountryAvoid);
			// Clearing the selection after removal makes CanExecute return false at the null check
			// until another entry is selected.
			SelectedCountryAvoid = null;
		}

		public SyncCommand AddCountryToAvoidListCommand
		{
			get { return new SyncCommand(AddCountryToAvoidListCommandExecute, AddCountryToAvoidListCommandCanExecute); }
		}

		private bool AddCountryToAvoidListCommandCanExecute()
		{
			// Adding needs a country picked from the full list that is not already avoided, which
			// keeps CountryAvoidList free of repeats. For example, picking a country that is
			// already in the list makes this return false.
			if (SelectedCountryDisplayItem == null)
			{
				return false;
			}
			if (CountryAvoidList.Contains(SelectedCountryDisplayItem))
			{
				return false;
			}
			return true;
		}

		private void AddCountryToAvoidListCommandExecute()
		{
			// The selection stays in place after adding, so the Contains check at once makes
			// CanExecute false for that same country.
			CountryAvoidList.Add(SelectedCountryDisplayItem);
		}

		private string _inputFIRExpression;

		public string InputFirExpression
		{
			get { return _inputFIRExpression; }
			set
			{
				Set(() => InputFirExpression, ref _inputFIRExpression, value);
			}
		}

		/// <summary>
		/// Starts with the user's saved avoid-FIR entries. GenerateRoute copies it into the request
		/// as firExpressions.
		/// </summary>
		private ObservableCollection<string> _firExpressionAvoidList;
		public ObservableCollection<string> FirExpressionAvoidList
		{
			get { return _firExpressionAvoidList; }
			set
			{
				Set(() => FirExpressionAvoidList, ref _firExpressionAvoidList, value);
			}
		}

		public SyncCommand AddInputFirExpressionToAvoidListCommand
		{
			get { return new SyncCommand(AddInputFirExpressionToAvoidListCommandCommandExecute, AddInputFirExpressionToAvoidListCommandCanExecute); }
		}

		private bool AddInputFirExpressionToAvoidListCommandCanExecute()
		{
			// Blank or whitespace-only input is refused, and so is text already in the list. The
			// string comparison is case-sensitive, so "abc" and "ABC" count as two entries.
			if (string.IsNullOrWhiteSpace(InputFirExpression))
			{
				return false;
			}
			if (FirExpressionAvoidList.Contains(InputFirExpression))
			{
				return false;
			}
			return true;
		}

		private void AddInputFirExpressionToAvoidListCommandCommandExecute()
		{
			// The text is stored as typed, without trimming or case change, and reaches
			// GetAutoRoutes unchanged.
			FirExpressionAvoidList.Add(InputFirExpression);
		}


		private string _selectedAvoidFirExpression;

		public string SelectedAvoidFirExpression
		{
			get { return _selectedAvoidFirExpression; }
			set
			{
				Set(() => SelectedAvoidFirExpression, ref _selectedAvoidFirExpression, value);
			}
		}

		public SyncCommand RemoveFirExpressionToAvoidListCommand
		{
			get { return new SyncCommand(RemoveFirExpressionToAvoidListCommandExecute, RemoveFirExpressionToAvoidListCommandCanExecute); }
		}

		/// <summary>
		/// Determines if you can remove a FIR expression from the avoid list
		/// </summary>
		/// <returns></returns>
		private bool RemoveFirExpressionToAvoidListCommandCanExecute()
		{
			// Only null is checked here. ObservableCollection.Remove on a value that is not in the
			// list returns false and changes nothing.
			if (SelectedAvoidFirExpression == null)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Removes the selected FIR expression from the avoid list
		/// </summary>
		private void RemoveFirExpressionToAvoidListCommandExecute()
		{
			FirExpressionAvoidList.Remove(SelectedAvoidFirExpression);
		}

		public AutoRouteViewModel(
			SpecificRouteTypeModel parent,
			SelnoTix.Controller.FlightDataController.CFlightDataController controller)
		{
			// The controller has to be stored first, because every loader below reads
			// m_Controller: its User, FlightSpec and DepartureTime.
			m_Controller = controller;
			m_Parent = parent;
			this.StatusText = string.Empty;
			this.ShowStatus = false;

			StaticCountryList = CountryListHelper.GetCountryDisplayItems();

			// Saved avoid-country codes that cannot be matched in StaticCountryList are dropped at
			// this step.
			var avoidCountries = GetAvoidCountriesAsCountryDisplayItems(m_Controller.User,
				StaticCountryList);
			CountryAvoidList = new ObservableCollection<ICountryDisplayItem>(avoidCountries);
			
			// The avoid-FIR list is taken from the user's saved settings as plain strings, with no
			// matching step.
			var avoidFIRs = m_Controller.User.GetAvoidFIRs();
			FirExpressionAvoidList = new ObservableCollection<string>(avoidFIRs);

			// The via and not-via lists each load the flight's via/not-via records separately; see
			// LoadCSVViaPoints and LoadCSVNotViaPoints.
			var viaPoints = LoadCSVViaPoints();
			ViaPoints = new ObservableCollection<ViaPointItem>(viaPoints);

			var notViaPoints = LoadCSVNotViaPoints();
			NotViaPoints = new ObservableCollection<ViaPointItem>(notViaPoints);

			// Only these two cost-function names are offered. The selected string is passed to
			// GetAutoRoutes exactly as it appears here.
			CostFunctionTypes = new List<string>() { "CALVELIA", "Distance" };
			SelectedCostFunction = CostFunctionTypes.Last();
			// The default is the last entry ("Distance"). It switches to the first entry ("CALVELIA")
			// only when the flight has a user whose settings have IsCALVELIA set. Reordering
			// CostFunctionTypes changes both defaults.
			if (m_Controller?.FlightSpec?.User != null
				&& ASConfiguration.EApplication.GenericInstance.UserInstance(
				m_Controller.FlightSpec.User).UserSettings.IsCALVELIA)
			{
				SelectedCostFunction = CostFunctionTypes.First();
			}
		}

		/// <summary>
		/// Blank codes are skipped. Each code is upper-cased with the invariant culture and
		/// compared exactly with ISO3ICAO. Unknown codes are dropped, and repeated codes are kept
		/// once. For example, saved codes "abc", "ABC" and "" give one item if the static list has
		/// an entry "ABC".
		/// </summary>
		private List<ICountryDisplayItem> GetAvoidCountriesAsCountryDisplayItems(ASInterfaces.UserInterfaces.IUser user, List<ICountryDisplayItem> staticCountryList)
		{
			var countryItems = new List<ICountryDisplayItem>();

			foreach (var country in user.GetAvoidCountries())
			{
				if (!string.IsNullOrWhiteSpace(country))
				{
					var result = staticCountryList.FirstOrDefault(x => x.ISO3ICAO == country.ToUpperInvariant());
					if (result != null)
					{
						if (!countryItems.Contains(result))
						{
							countryItems.Add(result);
						}
					}
				}
			}

			return countryItems;
		}

		private List<ViaPointItem> LoadCSVViaPoints()
		{
			// Fetches the flight's via/not-via records and keeps only the via entries. They are
			// resolved against navigation data requested for the departure time, and each valid
			// point is wrapped.
			var viaNotVias = m_Controller.GetViaNotViaData(m_Controller.FlightSpec).ToList();
			// The navigation data instance is requested for the flight's departure time, so points
			// resolve against the data for that time.
			var navigationManager = NavigationDataManagerAccessor.Instance(m_Controller.DepartureTime, true);
			var viaPoints = FlightRouteExtensionMethods.GetViaPoints(viaNotVias,
				navigationManager);
			return GetViaPointItems(viaPoints);
		}

		private List<ViaPointItem> LoadCSVNotViaPoints()
		{
			// Same steps as LoadCSVViaPoints, but it keeps the not-via entries. It fetches the
			// records again instead of sharing the earlier fetch.
			var viaNotVias = m_Controller.GetViaNotViaData(m_Controller.FlightSpec).ToList();
			var navigationManager = NavigationDataManagerAccessor.Instance(m_Controller.DepartureTime, true);
			var viaPoints = FlightRouteExtensionMethods.GetNotViaPoints(viaNotVias,
				navigationManager);

			return GetViaPointItems(viaPoints);
		}

		private List<ViaPointItem> GetViaPointItems(List<IPoint> viaNotViaPoints)
		{
			var result = new List<ViaPointItem>();

			// Null or empty input gives an empty list, never null, so the constructor can always
			// build its collections.
			if (viaNotViaPoints == null || !viaNotViaPoints.Any())
			{
				return result;
			}
			foreach (var temp in viaNotViaPoints)
			{
				// Points that are null or have an empty Identifier are left out of the displayed
				// list.
				if (temp != null && !string.IsNullOrEmpty((temp.Identifier)))
				{
					result.Add(new ViaPointItem()
					{
						Point = temp
					});
				}
			}

			return result;
		}

		/// <summary>
		/// Does the reverse of GetViaPointItems: it unwraps items for the route request and skips
		/// items whose Point is null. List order is kept, so via points reach GetAutoRoutes in the
		/// order shown.
		/// </summary>
		private List<IPoint> GetPoints(ObservableCollection<ViaPointItem> pointItems)
		{
			var result = new List<IPoint>();
			foreach (var temp in pointItems)
			{
				if (temp.Point != null)
				{
					result.Add(temp.Point);
				}
			}
			return result;
		}
		public string NotViaRoute
		{
			get
			{
				return m_NotViaPointRoute;
			}
			set
			{
				if (NotViaRoute != value)
				{
					m_NotViaPointRoute = value;
					RaisePropertyChanged(() => NotViaRoute);
				}
			}
		}

		private string _statusText;
		public string StatusText
		{
			get { return _statusText; }
			set
			{
				// Unlike most setters here, StatusText raises PropertyChanged on every assignment,
				// even when the text is unchanged.
				_statusText = value;
				RaisePropertyChanged(() => StatusText);
			}
		}

		private bool _showStatus;
		public bool ShowStatus
		{
			get { return _showStatus; }
			set
			{
				_showStatus = value;
				RaisePropertyChanged(() => ShowStatus);
			}
		}

		private bool routeSucceeded;
		public bool RouteSucceeded
		{
			get { return routeSucceeded; }
			set
			{
				routeSucceeded = value;
				RaisePropertyChanged(() => RouteSucceeded);
			}
		}
		public string NotViaPointTo
		{
			get
			{
				return m_NotViaPointTo;
			}
			set
			{
				if (NotViaPointTo != value)
				{
					m_NotViaPointTo = value;
					RaisePropertyChanged(() => NotViaPointTo);
				}

				AddNotViaCommand.RaiseCanExecuteChanged();
			}
		}
		/// <summary>
		/// Passed straight to GetAutoRoutes as the OTS flag of the request.
		/// </summary>
		public bool MustUseOTS
		{
			get
			{
				return m_MustUseOTS;
			}
			set
			{
				m_MustUseOTS = value;
				RaisePropertyChanged("MustUseOTS");
			}
		}

		public string NotViaPointFrom
		{
			get
			{
				return m_NotViaPointFrom;
			}
			set
			{
				if (NotViaPointFrom != value)
				{
					m_NotViaPointFrom = value;
					RaisePropertyChanged(() => NotViaPointFrom);
					// Re-querying the command lets the Add button follow the text: CanAddNotVia
					// becomes true once NotViaPointFrom is non-empty.
					AddNotViaCommand.RaiseCanExecuteChanged();
				}
			}
		}
		/// <summary>
		/// Gets or Sets the Vias route.
		/// </summary>
		public string ViaRoute
		{
			get
			{
				return m_ViaRoute;
			}
			set
			{
				if (ViaRoute != value)
				{
					m_ViaRoute = value;
					RaisePropertyChanged(() => ViaRoute);
				}
			}
		}

		/// <summary>
		/// Gets or sets the end route via point.
		/// </summary>
		public string ViaPointTo
		{
			get
			{
				return m_ViaPointTo;
			}
			set
			{
				if (ViaPointTo != value)
				{
					m_ViaPointTo = value;
					RaisePropertyChanged(() => ViaPointTo);
				}

				AddViaCommand.RaiseCanExecuteChanged();
			}
		}

		/// <summary>
		/// Gets or sets the start route via point.
		/// </summary>
		public string ViaPointFrom
		{
			get
			{
				return m_ViaPointFrom;
			}
			set
			{
				if (ViaPointFrom != value)
				{
					m_ViaPointFrom = value;
					RaisePropertyChanged(() => ViaPointFrom);
					// Re-querying the command lets the Add button follow the text: CanAddVia
					// becomes true once ViaPointFrom is non-empty.
					AddViaCommand.RaiseCanExecuteChanged();
				}
			}
		}

		/// <summary>
		/// Gets or Selected the selected Not Via point.
		/// </summary>
		public ViaPointItem SelectedNotViaPoint
		{
			get
			{
				return m_NotViaPoint;
			}
			set
			{
				if (SelectedNotViaPoint != value)
				{
					m_NotViaPoint = value;
					RaisePropertyChanged(() => SelectedNotViaPoint);
					// The remove button re-evaluates CanRemoveNotViaPoint, so it is enabled only
					// while a not-via item is selected.
					RemoveNotViaCommand.RaiseCanExecuteChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the collection of not via points.
		/// </summary>
		public ObservableCollection<ViaPointItem> NotViaPoints
		{
			get
			{
				return m_NotViaPoints;
			}
			set
			{
				if (NotViaPoints != value)
				{
					m_NotViaPoints = value;
					RaisePropertyChanged(() => NotViaPoints);
				}
			}
		}

		/// <summary>
		/// Gets the RemoveViaCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand RemoveViaCommand
		{
			get
			{
				// Commands are created on first read and then cached. This way the setters that
				// call RaiseCanExecuteChanged reach the same instance the view is bound to.
				if (m_RemoveViaCommand == null)
				{
					m_RemoveViaCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.RemoveViaPoint, this.CanRemoveViaPoint);
				}
				return m_RemoveViaCommand;
			}
		}

		/// <summary>
		/// Removes the selected not via point from the list of not via points.
		/// </summary>
		private void RemoveNotViaPoint()
		{
			// If the selection is null or no longer in the list, Remove changes nothing.
			NotViaPoints.Remove(SelectedNotViaPoint);
		}

		/// <summary>
		/// Gets or sets the selected airspace type.
		/// </summary>
		public string SelectedAirspaceType
		{
			get
			{
				return m_SelectedAirspaceType;
			}
			set
			{
				if (SelectedAirspaceType != value)
				{
					m_SelectedAirspaceType = value;
					RaisePropertyChanged(() => SelectedAirspaceType);
				}
			}
		}

		/// <summary>
		/// Gets or sets a list of airspace types.
		/// </summary>
		public List<string> AirspaceTypes
		{
			get
			{
				return m_AirspaceTypes;
			}
			set
			{
				if (AirspaceTypes != value)
				{
					m_AirspaceTypes = value;
					RaisePropertyChanged(() => AirspaceTypes);
				}
			}
		}

		#region private methods

		/// <summary>
		/// Validation rule for the remove not via point command.
		/// </summary>
		/// <returns></returns>
		private bool CanRemoveNotViaPoint()
		{
			// Works with the SelectedNotViaPoint setter, which re-queries this rule whenever the
			// selection changes.
			return SelectedNotViaPoint != null;
		}

		/// <summary>
		/// Removes the selected via point from the list of via points.
		/// </summary>
		private void RemoveViaPoint()
		{
			// Removes only the selected entry. Other points with the same identifier that AddVia
			// added together stay in the list.
			ViaPoints.Remove(SelectedViaPoint);
		}

		/// <summary>
		/// Validation rule for the RemoveViaCommand.
		/// </summary>
		/// <returns></returns>
		private bool CanRemoveViaPoint()
		{
			return SelectedViaPoint != null;
		}

		#endregion

		/// <summary>
		/// Gets or sets the selected via point.
		/// </summary>
		public ViaPointItem SelectedViaPoint
		{
			get
			{
				return m_SelectedViaPoint;
			}
			set
			{
				if (SelectedViaPoint != value)
				{
					m_SelectedViaPoint = value;
					RaisePropertyChanged(() => SelectedViaPoint);
					// Re-querying the command here is what enables and disables the via remove
					// button as the selection changes.
					RemoveViaCommand.RaiseCanExecuteChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the collection of via points.
		/// </summary>
		public ObservableCollection<ViaPointItem> ViaPoints
		{
			get
			{
				return m_ViaPoints;
			}
			set
			{
				if (ViaPoints != value)
				{
					m_ViaPoints = value;
					RaisePropertyChanged(() => ViaPoints);
				}
			}
		}

		/// <summary>
		/// Gets the AddViaCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand AddViaCommand
		{
			get
			{
				if (m_AddViaCommand == null)
				{
					m_AddViaCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.AddVia, this.CanAddVia);
				}
				return m_AddViaCommand;
			}
		}

		/// <summary>
		/// Adds a via point to the list of via points.
		/// </summary>
		private void AddVia()
		{
			// Looks up every navigation point with the typed identifier and adds them all. An
			// identifier shared by several points adds several entries, and an unknown identifier
			// adds nothing. No duplicate check is made, so adding the same identifier twice lists
			// its points twice.
			var pointList = NavigationDataManagerAccessor.Instance(
				m_Controller.DepartureTime, true).GetPointsByIdentifier(ViaPointFrom);
			if (pointList != null && pointList.Any())
			{
				foreach (var item in pointList)
				{
					ViaPoints.Add(new ViaPointItem() { Point = item });
				}
			}
		}

		/// <summary>
		/// Validation rule to run before adding a new via.
		/// </summary>
		/// <returns></returns>
		private bool CanAddVia()
		{
			// Only ViaPointFrom controls whether a via can be added.
			return !string.IsNullOrEmpty(ViaPointFrom);
		}

		/// <summary>
		/// Gets the RemoveNotViaCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand RemoveNotViaCommand
		{
			get
			{
				if (m_RemoveNotViaCommand == null)
				{
					m_RemoveNotViaCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.RemoveNotViaPoint, this.CanRemoveNotViaPoint);
				}
				return m_RemoveNotViaCommand;
			}
		}

		/// <summary>
		/// Gets the AddNotViaCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand AddNotViaCommand
		{
			get
			{
				if (m_AddNotViaCommand == null)
				{
					m_AddNotViaCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.AddNotVia, this.CanAddNotVia);
				}
				return m_AddNotViaCommand;
			}
		}

		/// <summary>
		/// Gets the AddAirspaceCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand AddAirspaceCommand
		{
			get
			{
				if (m_AddAirspaceCommand == null)
				{
					m_AddAirspaceCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.AddAirspace, this.CanAddAirspace);
				}
				return m_AddAirspaceCommand;
			}
		}

		/// <summary>
		/// Gets the RemoveAirspaceCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand RemoveAirspaceCommand
		{
			get
			{
				if (m_RemoveAirspaceCommand == null)
				{
					m_RemoveAirspaceCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.RemoveAirspace,
						this.CanRemoveAirspace);
				}
				return m_RemoveAirspaceCommand;
			}
		}

		/// <summary>
		/// Blocks overlapping runs: its setter re-queries GenerateRouteCommand, and
		/// CanGenerateRoute returns false while this flag is true.
		/// </summary>
		private bool m_IsGeneratingRoute;
		/// <summary>
		/// Gets or sets the property of whether or not we're already generating a route.
		/// </summary>
		public bool IsGeneratingRoute
		{
			get { return m_IsGeneratingRoute; }
			set
			{
				if (IsGeneratingRoute != value)
				{
					m_IsGeneratingRoute = value;
					RaisePropertyChanged(() => IsGeneratingRoute);
					GenerateRouteCommand.RaiseCanExecuteChanged();
				}
			}
		}
		/// <summary>
		/// Gets the GenerateRouteCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand GenerateRouteCommand
		{
			get
			{
				if (m_GenerateRouteCommand == null)
				{
					// The async lambda runs on the UI thread until the await. GenerateRoute then
					// runs on a thread-pool thread, and the code after the await resumes on the
					// captured UI context, so the setters below raise change notifications on the
					// UI thread.
					m_GenerateRouteCommand = new GalaSoft.MvvmLight.Command.RelayCommand(async () =>
					{
						GenerateRouteCommand.RaiseCanExecuteChanged();

						// Setting the flag before the work starts disables the bound control while
						// generation runs.
						IsGeneratingRoute = true;
						// Hides the previous status until the new outcome is known.
						ShowStatus = false;
						var result = await System.Threading.Tasks.Task.Run<RouteGenerationResponse>(() =>
						{
							return GenerateRoute();
						});

						IsGeneratingRoute = false;
						// A null response gets the "was null" text. Otherwise Success chooses
						// between the success text and the failure text.
						if (result == null)
						{
							RouteSucceeded = false;
							StatusText = SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_WasNull;
						}
						else
						{
							RouteSucceeded = result.Success;
							StatusText = result.Success
								? SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_Success
								: SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_Failure;
						}

						if (!RouteSucceeded)
						{
							// On failure, the response's error text is shown in a modal message
							// box before the status line becomes visible again.
							Xceed.Wpf.Toolkit.MessageBox.Show(result.ErrorText,
								SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_Failure, MessageBoxButton.OK,
								MessageBoxImage.Hand);
						}
						ShowStatus = true;
						GenerateRouteCommand.RaiseCanExecuteChanged();
					}, this.CanGenerateRoute);
				}
				return m_GenerateRouteCommand;
			}
		}

		/// <summary>
		/// Validator for generating a route.
		/// </summary>
		/// <returns></returns>
		private bool CanGenerateRoute()
		{
			// Depends only on IsGeneratingRoute, so generation is allowed whenever no run is in
			// progress.
			return !IsGeneratingRoute;
		}

		private SelnoTix.FlightPlanning.ViewModel.SpecificRouteTypeModel m_Parent;
		private SelnoTix.Controller.FlightDataController.CFlightDataController m_Controller;
		private bool m_ShowConstrainedAirspaces;

		/// <summary>
		/// Gets the CloseCommand.
		/// </summary>
		public GalaSoft.MvvmLight.Command.RelayCommand CloseCommand
		{
			get
			{
				if (m_CloseCOmmand == null)
				{
					m_CloseCOmmand = new GalaSoft.MvvmLight.Command.RelayCommand(this.CloseAutoRoute);
				}
				return m_CloseCOmmand;
			}
		}

		/// <summary>
		/// Closes the auto route window from view.
		/// </summary>
		private void CloseAutoRoute()
		{
			// Only changes visibility; the constraint lists and selections stay as they were, for
			// the next time the panel is shown.
			AutoRouteVisibility = Visibility.Collapsed;
		}

		private RouteGenerationResponse GenerateRoute()
		{
			// Runs off the UI thread. It gathers airports, runways, flight rules and flight level
			// from the parent's RouteDataController, feature switches from the user's
			// configuration, and the constraints held in this model, then calls GetAutoRoutes. An
			// exception thrown inside the try is logged and turned into a failure response.
			SelnoTix.Domain.ASFlight.ExtensionMethods.DynamicRoutesResult result;
			int routeRemaining;
			try
			{
				var flightSpecification = m_Controller.FlightSpec;

				SelnoTix.NavigationDatabase.Interfaces.IAirport departureAirport = m_Parent.RouteDataController.DepartureAirport;
				SelnoTix.NavigationDatabase.Interfaces.IAirport destinationAirport = m_Parent.RouteDataController.DestinationAirport;
				SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightRules rules = m_Parent.RouteDataController.GetFlightRules();

				// A missing runway is passed as an empty identifier rather than null when the
				// SID/STAR specification is built.
				string depRunwayIdentifier = m_Parent.RouteDataController.DepartureRunway == null ? string.Empty : m_Parent.RouteDataController.DepartureRunway.Identifier;
				string arrRunwayIdentifier = m_Parent.RouteDataController.DestinationRunway == null ? string.Empty : m_Parent.RouteDataController.DestinationRunway.Identifier;

				var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(m_Controller.FlightSpec.User);
				var features = configuration.Features;

				var sidStarCalcSpec = flightSpecification.GetSidStarCalculationSpecification(depRunwayIdentifier, arrRunwayIdentifier);
				// Three feature switches from the user's configuration decide how approaches,
				// STARs and missed approaches are connected.
				sidStarCalcSpec.ShouldAlwaysConnectApproachesToStars = features.ShouldAlwaysConnectApproachesToStarsBool;
				sidStarCalcSpec.ShouldAddApproachEnrouteTransitionsToSTARList = features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
				sidStarCalcSpec.ShouldUseMissedApproachForAlternateRoutes = features.ShouldUseMissedApproachForAlternateRoutesBool;

				// These are the SIDs and STARs that the flight specification marks as not usable
				// at the two airports.
				var noUseSids = flightSpecification.GetNoUseSids(departureAirport);
				var noUseStars = flightSpecification.GetNoUseStars(destinationAirport);

				// Each constraint is copied into a new list here, so later edits in the view do
				// not change the request already being built.
				var viaPoints = GetPoints(ViaPoints);
				var notViaPoints = GetPoints(NotViaPoints);
				var firExpressions = FirExpressionAvoidList.ToList();
				var avoidCountries = CountryAvoidList.Select(x => x.ISO3ICAO).ToList();
				// The same limit is passed to GetAutoRoutes and is used below to cap how many
				// routes are added.
				int maxNumberOfRoutes = features.MaxNumberOfCustomAutoRoutesVer2;

				result = FlightRouteExtensionMethods.GetAutoRoutes(
					maxNumberOfRoutes,
					Domain.ASRoute.Entity.ERouteSource.CustomAutoRouteSource,
					flightSpecification,
					departureAirport,
					destinationAirport,
					rules,
					m_Parent.RouteDataController.Flightlevel,
					SelectedCostFunction,
					MustUseOTS,
					sidStarCalcSpec,
					noUseSids,
					noUseStars,
					viaPoints,
					notViaPoints,
					firExpressions,
					avoidCountries);

				// Three failures are told apart: a null result, an unsuccessful result carrying
				// the service's code and text with nulls turned into empty strings, and a success
				// that has no non-null routes.
				if (result == null)
				{
					return new RouteGenerationResponse()
					{
						Success = false,
						ErrorCode = string.Empty,
						ErrorText = SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_WasNull
					};
				}

				if (!result.Success)
				{
					return new RouteGenerationResponse()
					{
						Success = false,
						ErrorCode = result.ErrorCode == null ? string.Empty : result.ErrorCode,
						ErrorText = result.ErrorText == null ? string.Empty : result.ErrorText
					};
				}

				// Null entries are removed first, so the zero-routes check and the count below see
				// only real routes.
				result.DynamicRoutes = result.DynamicRoutes.Where(x => x != null).ToList();
				if (!result.DynamicRoutes.Any())
				{
					return new RouteGenerationResponse()
					{
						Success = false,
						ErrorCode = string.Empty,
						ErrorText = SelnoTix.FlightPlanning.Strings.RouteViewGrid_RouteGeneration_RouteServiceResponse_ZeroRoutes
					};
				}

				// Example: with 7 routes returned and a limit of 5, routeRemaining starts at 5 and
				// the loop stops after the fifth route. With 3 routes and a limit of 5, it starts
				// at 3 and all three are added.
				routeRemaining = Math.Min(result.DynamicRoutes.Count, maxNumberOfRoutes);
				// The parent's routes are changed on the UI thread through Invoke, which blocks
				// this worker until the loop ends. The success response is therefore built only
				// after the routes are in place.
				GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.Invoke(new Action(() =>
				{
					foreach (var route in result.DynamicRoutes)
					{
						// Each route is compared by the parent's route controller before it is
						// added, in the order the service returned them.
						m_Parent.RouteDataController.CompareSingleRoute(route);
						m_Parent.AddRoute(route);
						routeRemaining--;
						if (routeRemaining == 0) { return; }
					}
				}));
				return new RouteGenerationResponse()
				{
					Success = true,
					ErrorCode = result.ErrorCode == null ? string.Empty : result.ErrorCode,
					ErrorText = result.ErrorText == null ? string.Empty : result.ErrorText
				};
			}
			catch (System.Exception ex)
			{
				// The exception is logged as critical. Its message becomes the error text with an
				// "Exception: " prefix, under the fixed code UNKNOWN_ERROR.
				SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(AutoRouteViewModel)).CriticalError("Failed to generate route", ex);
				return new RouteGenerationResponse()
				{
					Success = false,
					ErrorCode = "UNKNOWN_ERROR",
					ErrorText = "Exception: " + ex.Message
				};
			}
		}

		/// <summary>
		/// Zooms the map on avoided airspaces and draws the geographies on the map.
		/// </summary>
		public void DrawAirspaces()
		{
			// Does nothing while m_AvoidedAirspaces is null. Each Shape is parsed as well-known
			// text into a SqlGeography.
			if (m_AvoidedAirspaces != null)
			{
				var geographies = new Dictionary<string, SqlGeography>();
				foreach (Airspace airspace in m_AvoidedAirspaces)
				{
					SqlGeography s = SqlGeography.Parse(new SqlString(airspace.Shape));
					// Example label: an airspace named "X" with limits 100 and 250 becomes "X
					// (FL100 - FL250)". Dictionary.Add throws ArgumentException if two airspaces
					// produce the same label.
					string name = airspace.Name + string.Format(" (FL{0} - FL{1})", airspace.LowerFLLimit, airspace.UpperFLLimit);
					geographies.Add(name, s);
				}

				// Drawing is left to the parent's own Parent, which owns the map.
				m_Parent.Parent.DrawGeographies(geographies);
			}
		}

		/// <summary>
		/// Gets or sets a value for whether or not the constrained airspaces should be shown on the map.
		/// </summary>
		public bool ShowConstrainedAirspaces
		{
			get
			{
				return m_ShowConstrainedAirspaces;
			}
			set
			{
				// Only a real change draws or clears, so setting the same value again does not
				// redraw the map.
				if (ShowConstrainedAirspaces != value)
				{
					m_ShowConstrainedAirspaces = value;
					RaisePropertyChanged(() => ShowConstrainedAirspaces);

					// Draw airspaces
					if (ShowConstrainedAirspaces)
					{
						DrawAirspaces();
					}
					else
					{
						ClearAirspaces();
					}
				}
			}
		}
		private void ClearAirspaces()
		{
			m_Parent.Parent.ClearAirspaces();
		}

		private System.Collections.Generic.List<ProfileItem> m_EstimatedProfile;
		/// <summary>
		/// Gets or sets the estimated estimated profile of the flight.
		/// </summary>
		public System.Collections.Generic.List<ProfileItem> EstimatedProfile
		{
			get { return m_EstimatedProfile; }
			set
			{
				if (EstimatedProfile != value)
				{
					m_EstimatedProfile = value;
					RaisePropertyChanged(() => EstimatedProfile);
				}
			}
		}

		public static ERouteSource GetRouteSource()
		{
			return ERouteSource.CustomRouteSource;
		}

		private double m_AirwayAffinity;
		/// <summary>
		/// Gets or sets the airway affinity to dictate how much the route shoudl follow airways.
		/// </summary>
		public double AirwayAffinity
		{
			get { return m_AirwayAffinity; }
			set
			{
				if (AirwayAffinity != value)
				{
					m_AirwayAffinity = value;
					RaisePropertyChanged(() => AirwayAffinity);
				}
			}
		}
		/// <summary>
		/// Adds the specified airspace to the list of airspaces to avoid.
		/// </summary>
		private void AddAirspace()
		{
			// Adds the typed text as it is, with no duplicate check.
			AvoidAirspaces.Add(AirspaceToAvoid);
		}

		private List<Warning> m_TFRWarnings;
		/// <summary>
		/// Gets or sets a list of warnings about TFRs.
		/// </summary>
		public List<Warning> TFRWarnings
		{
			get { return m_TFRWarnings; }
			set
			{
				if (TFRWarnings != value)
				{
					m_TFRWarnings = value;
					RaisePropertyChanged(() => TFRWarnings);
				}
			}
		}

		/// <summary>
		/// Gets or sets the visibility of the AutoRoute panel.
		/// </summary>
		public Visibility AutoRouteVisibility
		{
			get
			{
				return m_ShowAutoRoute;
			}
			set
			{
				if (AutoRouteVisibility != value)
				{
					m_ShowAutoRoute = value;
					RaisePropertyChanged(() => AutoRouteVisibility);
				}
			}
		}
		/// <summary>
		/// Removes the selected airspace from the list of avoided airspaces.
		/// </summary>
		private void RemoveAirspace()
		{
			AvoidAirspaces.Remove(SelectedAirspace);
		}

		/// <summary>
		/// Validation rule for removing an airspace.
		/// </summary>
		/// <returns></returns>
		private bool CanRemoveAirspace()
		{
			// Only SelectedAirspace is checked; a selection that is not in the list makes Remove
			// do nothing.
			return !string.IsNullOrEmpty(SelectedAirspace);
		}

		private string m_SelectedAirspace;
		/// <summary>
		/// Gets or sets the selected airspace.
		/// </summary>
		public string SelectedAirspace
		{
			get
			{
				return m_SelectedAirspace;
			}
			set
			{
				if (SelectedAirspace != value)
				{
					m_SelectedAirspace = value;
					RaisePropertyChanged(() => SelectedAirspace);
					// Both airspace commands are re-queried on every change, because
					// CanAddAirspace reads AirspaceToAvoid and CanRemoveAirspace reads
					// SelectedAirspace.
					AddAirspaceCommand.RaiseCanExecuteChanged();
					RemoveAirspaceCommand.RaiseCanExecuteChanged();
				}
			}
		}
		/// <summary>
		/// Gets or sets a list of airspaces to avoid.
		/// </summary>
		public System.Collections.ObjectModel.ObservableCollection<string> AvoidAirspaces
		{
			get
			{
				return m_AvoidAirspaces;
			}
			set
			{
				if (AvoidAirspaces != value)
				{
					m_AvoidAirspaces = value;
					RaisePropertyChanged(() => AvoidAirspaces);
				}
			}
		}

		private string m_AirspaceToAvoid;
		/// <summary>
		/// Gets or sets the airspace to avoid.
		/// </summary>
		public string AirspaceToAvoid
		{
			get
			{
				return m_AirspaceToAvoid;
			}
			set
			{
				if (AirspaceToAvoid != value)
				{
					m_AirspaceToAvoid = value;
					RaisePropertyChanged(() => AirspaceToAvoid);
					// Keeps the Add button in step with the typed text, which CanAddAirspace
					// checks for being non-empty.
					AddAirspaceCommand.RaiseCanExecuteChanged();
					RemoveAirspaceCommand.RaiseCanExecuteChanged();
				}
			}
		}

		/// <summary>
		/// Validation rule for adding an airspace to avoid.
		/// </summary>
		/// <returns></returns>
		private bool CanAddAirspace()
		{
			return !string.IsNullOrEmpty(AirspaceToAvoid);
		}

		/// <summary>
		/// Adds a not via point to the list of not via points.
		/// </summary>
		private void AddNotVia()
		{
			// Works like AddVia, but fills NotViaPoints using NotViaPointFrom. Every point sharing
			// the identifier is added, and repeats are not checked.
			var pointList = NavigationDataManagerAccessor.Instance(
				m_Controller.DepartureTime, true).GetPointsByIdentifier(NotViaPointFrom);
			if (pointList != null && pointList.Any())
			{
				foreach (var item in pointList)
				{
					NotViaPoints.Add(new ViaPointItem() { Point = item });
				}
			}
		}

		/// <summary>
		/// Validation rule to run before adding a new not via.
		/// </summary>
		/// <returns></returns>
		private bool CanAddNotVia()
		{
			return !string.IsNullOrEmpty(NotViaPointFrom);
		}
		/// <summary>
		/// The constructor sets it to one of CostFunctionTypes, and GenerateRoute passes it as the
		/// cost-function name.
		/// </summary>
		public string SelectedCostFunction
		{
			get
			{
				return m_SelectedCostFunction;
			}
			set
			{
				if (SelectedCostFunction != value)
				{
					m_SelectedCostFunction = value;
					RaisePropertyChanged(() => SelectedCostFunction);
				}
			}
		}

		public List<string> CostFunctionTypes
		{
			get
			{
				return m_CostFunctionTypes;
			}
			set
			{
				if (CostFunctionTypes != value)
				{
					m_CostFunctionTypes = value;
					RaisePropertyChanged(() => CostFunctionTypes);
				}
			}
		}

		/// <summary>
		/// The panel starts collapsed, and CloseCommand sets it back to Collapsed.
		/// </summary>
		private System.Windows.Visibility m_ShowAutoRoute = Visibility.Collapsed;



		private List<SelnoTix.Domain.RouteGeneration.Entities.Airspace> m_AvoidedAirspaces;
		private string m_NotViaPointFrom;
		private string m_NotViaPointTo;
		private string m_NotViaPointRoute;
		private GalaSoft.MvvmLight.Command.RelayCommand m_AddViaCommand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_RemoveViaCommand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_AddNotViaCommand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_RemoveNotViaCommand;
		private ViaPointItem m_SelectedViaPoint;
		private ViaPointItem m_NotViaPoint;
		private GalaSoft.MvvmLight.Command.RelayCommand m_GenerateRouteCommand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_CloseCOmmand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_AddAirspaceCommand;
		private GalaSoft.MvvmLight.Command.RelayCommand m_RemoveAirspaceCommand;
		private string m_SelectedAirspaceType;
		private List<string> m_AirspaceTypes;
		private bool m_UseAirfieldDirects;
	}
}
