/*
 * Shows the border and FIR crossings of a flight's calculated ATC route and lets the user assign
 * overflight permits, build a route text from marked waypoints and export the crossings. When the
 * controller reports a finished calculation, the route is computed on a background worker, or
 * taken from a per-route cache. Filter then produces the ordered, filtered CalculatedCollection
 * that the view binds to. Selecting an STS value in the ribbon applies matching permits to the
 * crossings and rewrites the flight's item 18 remarks with STS/ and RMK/ entries. Permit reactions
 * are switched off by a static flag while collections are rewired.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.BorderIntersection;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.BorderIntersection.Managers;
using SelnoTix.Domain.BorderIntersection.Managers.PermitManager;
using SelnoTix.FlightPlanning.BorderIntersection;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Controller.FlightDataController;

namespace SelnoTix.FlightPlanning.ViewModel
{
	// Inside the namespace, so that it is not hidden by the namespace SelnoTix.Configuration.
	using Configuration=System.Configuration.ConfigurationManager;

	/// <summary>
	/// View model behind the border intersection page and its ribbon group; it implements the guide
	/// interface so the page is validated and refreshed as the user moves between guide steps.
	/// </summary>
	public class BorderIntersectionViewModel : ASViewModelBase, IGuideEnabledViewModel
	{
		#region Fields

		private CFlightDataController _controller;
		/// <summary>
		/// Cache of unfiltered results keyed by the exact ATC route string; it is locked because
		/// Calculate reads and writes it on background worker threads.
		/// </summary>
		private readonly Dictionary<string, ObservableCollection<BorderIntersectionItem>> _calculatedRoutes = new Dictionary<string, ObservableCollection<BorderIntersectionItem>>();
		/// <summary>
		/// Unfiltered items of the current route; each filter change starts again from this set,
		/// not from the displayed collection.
		/// </summary>
		private ObservableCollection<BorderIntersectionItem> _calculatedBorderIntersectionItems;
		/// <summary>
		/// Filtered items ordered by distance, as displayed; permits, item 18 remarks and export
		/// all work on this collection.
		/// </summary>
		private ObservableCollection<BorderIntersectionItem> _calculatedCollection;
		/// <summary>
		/// Items of the ribbon permit combo box, which binds to this instance directly, so it is
		/// refilled in place rather than replaced.
		/// </summary>
		private ObservableCollection<string> stsList = new ObservableCollection<string>();
		private RelayCommand _exportCommand;
		private bool _exportIsEnabled;
		private bool _isCalculating;
		private bool controllerIsCalculating;
		private bool calculateOnControllerCalculatingEnded;
		private string _message;
		private string _SelectedRoute;
		private string _AtcRoutePoints;
		private bool _showFirIntersections;
		private bool _showWayPoints;
		private bool _ShouldShowMessage;
		private bool _ShouldShowSelectedRoute;

		private GuideItemTypes lastGuideItem;
		private ObservableCollection<IBorderIntersectionPermit> _permitList = new ObservableCollection<IBorderIntersectionPermit>();
		private readonly BorderIntersectionPermitsManager _permitsManager;
		/// <summary>
		/// Static and volatile, so it is shared by every instance and across threads; while false,
		/// PermitChanged from items does not rebuild item 18.
		/// </summary>
		private static volatile bool _reactToPermitChange = true;
		/// <summary>
		/// Serialises the clear-and-rebuild of the item 18 remarks.
		/// </summary>
		private static readonly object remarkLock = new object();
		private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(BorderIntersectionViewModel));

		private RelayCommand m_CopyMarkedRouteTextCommand;
		private RelayCommand m_CopyMarkedRouteATCRouteCommand;
		private string stsSelectionChanged;

		#endregion //Fields

		/// <summary>
		/// Subscribes to the controller's calculation and specification events, so Cleanup must run
		/// to detach this instance; the permits manager reads its STS list file from the app
		/// setting, falling back to "stsList.xml".
		/// </summary>
		public BorderIntersectionViewModel(CFlightDataController controller)
		{
			_controller = controller;
			_controller.FlightSpecificationChanged += OnFlightSpecificationChanged;
			_controller.CalculationEnded += OnCalculationEnded;
			_controller.CalculationStarted += OnCalculationStarted;

			MarkedBorderIntersectionItems = new List<BorderIntersectionItem>();
			ExportCommand = new RelayCommand(ExecuteExport);
			_permitsManager = new BorderIntersectionPermitsManager(_controller.User, Configuration.AppSettings["BorderIntersection.STSListFileName"] ?? "stsList.xml");
			PopulatePermitCombo();
			_permitsManager.DataChanged += OnPermitsDataChanged;
		}

		/// <summary>
		/// Replaces the displayed table with a message while the flight plan is being recalculated;
		/// the text depends on whether a calculated ATC route already exists.
		/// </summary>
		private void OnCalculationStarted(object sender, EventArgs args)
		{
			if (string.IsNullOrWhiteSpace(_controller?.FlightLog?.CalculatedATCRoute))
			{
				Message = Strings.BorderIntersection_PleaseSelectRoute;
			}
			else
			{
				Message = Strings.BorderIntersection_WaitingForFlightCalculationToFinish;
			}

			ShouldShowMessage = true;
			ShouldShowSelectedRoute = false;
		}

		/// <summary>
		/// A missing route or a route that is only the direct string ends with a prompt and no
		/// calculation; the visibility flags are left as they were. Any other route starts the
		/// border calculation.
		/// </summary>
		private void OnCalculationEnded(object sender, EventArgs args)
		{
			if (string.IsNullOrWhiteSpace(_controller?.FlightLog?.CalculatedATCRoute) || _controller?.FlightLog?.CalculatedATCRoute == EFlightRoute.DCTString)
			{
				Message = Strings.BorderIntersection_PleaseSelectRoute;
				return;
			}

			Message = Strings.BorderIntersection_WaitingForFlightCalculationToFinish;

			ShouldShowMessage = true;
			ShouldShowSelectedRoute = false;
			StartCalculateBorderIntersection();
		}

		private void OnPermitsDataChanged(object sender, EventArgs e)
		{
			PopulatePermitCombo();
		}

		/// <summary>
		/// Rebuilds the STS choices on the UI dispatcher, because the combo box is bound to stsList
		/// and this method is also called from the calculation worker thread.
		/// </summary>
		private void PopulatePermitCombo()
		{
			Application.Current.Dispatcher.BeginInvoke((Action) (() =>
			{
				stsList.Clear();
				
				// Where is evaluated lazily while items are added, so duplicates within the static
				// list are skipped as well as duplicates of earlier entries.
				foreach (string aCurrentSTS in _permitsManager.GetStaticSTSList().Where(sts => !stsList.Contains(sts)))
				{
					stsList.Add(aCurrentSTS);
				}

				_permitList =
					new ObservableCollection<IBorderIntersectionPermit>(_permitsManager.GetAllPermits());

				// STS values from the permits are appended after the static ones. For example,
				// static {A, B} and permits with {B, C, C} give A, B, C.
				foreach (string sts in _permitList.SelectMany(permit => permit.STS).ToList().Where(sts => !stsList.Contains(sts)))
				{
					stsList.Add(sts);
				}
			}));
		}

		private void OnFlightSpecificationChanged(object sender, EventArgs e)
		{
			if (_controller == null)
			{
				return;
			}

			var spec = _controller.FlightSpec;
		}

		/// <summary>
		/// Detaches every event handler this instance added. Because _controller is set to null,
		/// any member that dereferences it must not run after Cleanup.
		/// </summary>
		public override void Cleanup()
		{
			base.Cleanup();

			_controller.FlightSpecificationChanged -= OnFlightSpecificationChanged;
			_controller.CalculationStarted -= OnCalculationStarted;
			_controller.CalculationEnded -= OnCalculationEnded;
			_controller = null;
			_permitsManager.DataChanged -= OnPermitsDataChanged;
			_calculatedCollection = null;
		}

		#region Public Command Properties

		public bool ExportIsEnabled
		{
			get { return _exportIsEnabled; }
			set
			{
				if (_exportIsEnabled == value)
				{
					return;
				}

				_exportIsEnabled = value;
				RaisePropertyChanged("ExportIsEnabled");
			}
		}

		/// <summary>
		/// Sets and gets the CalculatedCollection property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public ObservableCollection<BorderIntersectionItem> CalculatedCollection
		{
			get 
			{
				return _calculatedCollection;
			}
			set
			{
				try
				{
					// These steps run before the equality check, so assigning the same collection
					// still clears the marked waypoints and the route text.
					MarkedBorderIntersectionItems.Clear();
					AtcRoutePoints = GenerateAtcRoutePointsString();
					Application.Current.Dispatcher.BeginInvoke((Action) (() =>
					{
						CopyMarkedRouteTextCommand.RaiseCanExecuteChanged();
						CopyMarkedRouteATCRouteCommand.RaiseCanExecuteChanged();
					}));
					// Suppresses item PermitChanged reactions while handlers are moved between
					// collections; the finally block restores the flag and raises PropertyChanged
					// even on the early returns.
					_reactToPermitChange = false;

					// When the same collection is assigned again, no handlers are moved, which
					// keeps each item subscribed exactly once.
					if (_calculatedCollection == value)
					{
						return;
					}

					// Handlers are removed from the old items first, so that items reused in a new
					// collection do not end up subscribed twice.
					if (_calculatedCollection != null)
					{
						foreach (BorderIntersectionItem intersectionItem in _calculatedCollection)
						{
							intersectionItem.PermitChanged -= eBorderIntersectionItem_PermitChanged;
							intersectionItem.IsSelectedChanged -= eBorderIntersectionItem_IsSelectedChanged;
						}
					}

					_calculatedCollection = value;

					if (_calculatedCollection == null)
					{
						ExportIsEnabled = false;
						return;
					}

					foreach (BorderIntersectionItem intersectionItem in _calculatedCollection)
					{
						intersectionItem.PermitChanged += eBorderIntersectionItem_PermitChanged;
						intersectionItem.IsSelectedChanged += eBorderIntersectionItem_IsSelectedChanged;
					}

					// Export is enabled only while a collection exists; the null case has already
					// returned above.
					ExportIsEnabled = (value != null);
				}
				finally
				{
					_reactToPermitChange = true;
					RaisePropertyChanged(() => CalculatedCollection);
				}
			}
		}

		/// <summary>
		/// A permit edited on a single item rebuilds item 18 from the current STS selection, or
		/// with no STS entry when none is selected. It is ignored while the flag is off.
		/// </summary>
		private void eBorderIntersectionItem_PermitChanged(object sender, EventArgs e)
		{
			if (_reactToPermitChange && sender != null)
			{
				BorderIntersectionItem item = (BorderIntersectionItem) sender;

				ApplyItem18Changes(string.IsNullOrWhiteSpace(STSSelectionChanged) ? new List<string>() : new List<string> {STSSelectionChanged});
			}
		}

		/// <summary>
		/// Reacts to changes to an item's IsSelected property in order to generate the
		/// waypoint displays.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void eBorderIntersectionItem_IsSelectedChanged(object sender, EventArgs e)
		{
			var item = (BorderIntersectionItem) sender;
			if (item == null)
			{
				return;
			}

			// Only waypoints can be marked; selecting any other item type leaves the marked route
			// unchanged.
			if (item.BorderIntersectionItemType != BorderIntersectionItemType.WayPoint)
			{
				return;
			}

			if (item.IsSelected)
			{
				AddMarkedBorderIntersectionItem(item);
			}
			else
			{
				RemoveMarkedBorderIntersectionItem(item);
			}
		}

		private void RemoveMarkedBorderIntersectionItem(BorderIntersectionItem item)
		{
			MarkedBorderIntersectionItems.Remove(item);
			AtcRoutePoints = GenerateAtcRoutePointsString();
			RaisePropertyChanged(() => ShouldShowMarkedRoute);
			CopyMarkedRouteTextCommand.RaiseCanExecuteChanged();
			CopyMarkedRouteATCRouteCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		/// Joins the marked items in the order they were marked, each followed by its connection to
		/// the next item, except the last. For example, a point named P1 with connection L1
		/// followed by an unnamed point gives "P1 L1 " plus the second point's ICAO position
		/// string. An item without a waypoint name falls back to its ICAO position string.
		/// </summary>
		private string GenerateAtcRoutePointsString()
		{
			string result = string.Empty;
			for (int index = 0; index < MarkedBorderIntersectionItems.Count; index++)
			{
				var currentItem = MarkedBorderIntersectionItems[index];
				string stringToAddToResult = currentItem.WayPoint;
				if (string.IsNullOrEmpty(stringToAddToResult))
				{
					stringToAddToResult = currentItem.Position.ToIcaoString();
				}
				// The connection comes from the current item, not the next one, and the last item
				// gets none, so the text alternates point, connection, point.
				if (index < MarkedBorderIntersectionItems.Count - 1)
				{
					stringToAddToResult += " " + GetConnectionToNextWayPoint(currentItem) + " ";
				}
				result += stringToAddToResult;
			}

			return result.TrimEnd();
		}

		/// <summary>
		/// A null item yields the direct-routing string, so a missing item still produces a valid
		/// connector.
		/// </summary>
		private string GetConnectionToNextWayPoint(BorderIntersectionItem borderIntersectionItem)
		{
			return borderIntersectionItem != null ? borderIntersectionItem.ConnectionToNextItem : EFlightRoute.DCTString;
		}

		private void AddMarkedBorderIntersectionItem(BorderIntersectionItem item)
		{
			MarkedBorderIntersectionItems.Add(item);
			AtcRoutePoints = GenerateAtcRoutePointsString();
			RaisePropertyChanged(() => ShouldShowMarkedRoute);
			CopyMarkedRouteTextCommand.RaiseCanExecuteChanged();
			CopyMarkedRouteATCRouteCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		/// Kept in marking order rather than distance order; the route text and a marked export
		/// follow this order.
		/// </summary>
		private List<BorderIntersectionItem> MarkedBorderIntersectionItems { get; set; }

		/// <summary>
		/// Sets and gets the IsCalculating property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public bool IsCalculating
		{
			get 
			{
				return _isCalculating;
			}
			set
			{
				if (_isCalculating == value)
				{
					return;
				}

				_isCalculating = value;
				RaisePropertyChanged("IsCalculating");
			}
		}

		/// <summary>
		/// Sets and gets the ExportCommand property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public RelayCommand ExportCommand
		{
			get 
			{
				return _exportCommand;
			}
			set
			{
				if (_exportCommand == value)
				{
					return;
				}

				_exportCommand = value;
				RaisePropertyChanged("ExportCommand");
			}
		}

		#region CopyMarkedRouteTextCommand Related Code

		/// <summary>
		/// Gets the CopyMarkedRouteTextCommand property which is used to copy the marked 
		/// route points to the clipboard.
		/// </summary>
		public RelayCommand CopyMarkedRouteTextCommand
		{
			get
			{
				// Created on first access, so the CanExecute refresh calls elsewhere always find a
				// command instance.
				return m_CopyMarkedRouteTextCommand ?? (m_CopyMarkedRouteTextCommand = new RelayCommand(CopyMarkedRouteTextToClipboard, CopyMarkedRouteTextToClipboard_CanExecute));
			}
		}

		private void CopyMarkedRouteTextToClipboard()
		{
			Clipboard.SetData(DataFormats.Text, AtcRoutePoints);
		}

		private bool CopyMarkedRouteTextToClipboard_CanExecute()
		{
			return MarkedBorderIntersectionItems != null && MarkedBorderIntersectionItems.Any();
		}

		#endregion //CopyMarkedRouteTextCommand Related Code

		#region CopyMarkedRouteATCRouteCommand Related Code

		/// <summary>
		/// Gets the CopyMarkedRouteATCRouteCommand property which is used to copy the marked 
		/// route as an ATC route to the clipboard.
		/// </summary>
		public RelayCommand CopyMarkedRouteATCRouteCommand
		{
			get
			{
				return m_CopyMarkedRouteATCRouteCommand ?? (m_CopyMarkedRouteATCRouteCommand = new RelayCommand(CopyMarkedRouteATCRouteToClipboard, CopyMarkedRouteATCRouteToClipboard_CanExecute));
			}
		}

		private void CopyMarkedRouteATCRouteToClipboard()
		{
			string result = CreateATCRouteFromAtcRoutePoints(AtcRoutePoints);
			Clipboard.SetData(DataFormats.Text, result);
		}

		/// <summary>
		/// Expects tokens that alternate point and connection, upper-cases them, and drops a middle
		/// point when the same connection repeats. For example, "p1 l1 p2 l1 p3" gives "P1 L1 P3",
		/// while "P1 L1 P2 L2 P3" stays unchanged. Text with no inner space is returned as it is.
		/// </summary>
		private string CreateATCRouteFromAtcRoutePoints(string atcRoutePoints)
		{
			string result = atcRoutePoints.ToUpperInvariant().Trim();
			if (string.IsNullOrEmpty(result))
			{
				return result;
			}

			int spaceIndex = result.IndexOf(" ", StringComparison.Ordinal);
			if (spaceIndex <= 0)
			{
				return result;
			}

			string temp = result;
			string lastButOneValue = string.Empty;
			string lastValue = string.Empty;
			string physicalLastValue = string.Empty;
			result = string.Empty;
			int counter = 0;
			bool hasReachedLast = false;
			while (spaceIndex > 0)
			{
				// Even counters hold points. The first point starts the result; later points are
				// held in lastButOneValue until the following connection decides whether they are
				// written.
				if (counter == 0 || counter % 2 == 0)
				{
					lastButOneValue = temp.Substring(0, spaceIndex);
					if (counter == 0)
					{
						result = lastButOneValue;
						lastButOneValue = string.Empty;
					}
				}
				else
				{
					physicalLastValue = lastValue;
					lastValue = temp.Substring(0, spaceIndex);
					if (string.IsNullOrEmpty(physicalLastValue))
					{
						result += " " + lastValue;
					}
					else if(lastValue == EFlightRoute.DCTString || physicalLastValue != lastValue)
					{
						result += " " + lastButOneValue + " " + lastValue;
					}				
				}

				temp = temp.Substring(spaceIndex).Trim();
				spaceIndex = temp.IndexOf(" ", StringComparison.Ordinal);
				// The last token has no trailing space, so its length stands in for the space
				// index once, letting the loop read the final point.
				if (spaceIndex < 0 && counter > 0 && !hasReachedLast)
				{
					spaceIndex = temp.Length;
					hasReachedLast = true;
				}
				counter++;
			}

			// The last point read is appended after the loop, because no connection follows it
			// inside the loop.
			result += " " + lastButOneValue;
			return result;
		}

		private bool CopyMarkedRouteATCRouteToClipboard_CanExecute()
		{
			return MarkedBorderIntersectionItems != null && MarkedBorderIntersectionItems.Any();
		}

		#endregion //CopyMarkedRouteATCRouteCommand Related Code

		/// <summary>
		/// Sets and gets the ShowFirIntersections property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public bool ShowFirIntersections
		{
			get
			{
				return _showFirIntersections;
			}
			set
			{
				if (_showFirIntersections == value)
				{
					return;
				}

				_showFirIntersections = value;
				RaisePropertyChanged("ShowFirIntersections");
				// Changing the filter rebuilds the displayed collection, and with it the marked
				// waypoints and route text, from the unfiltered items.
				Filter(_calculatedBorderIntersectionItems);
			}
		}

		/// <summary>
		/// Sets and gets the ShowWayPoints property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public bool ShowWayPoints
		{
			get
			{
				return _showWayPoints;
			}
			set
			{
				if (_showWayPoints == value)
				{
					return;
				}

				_showWayPoints = value;
				RaisePropertyChanged("ShowWayPoints");
				Filter(_calculatedBorderIntersectionItems);
			}
		}

		public string STSSelectionChanged
		{
			get
			{
				return stsSelectionChanged;
			}
			set
			{
				if (stsSelectionChanged == value)
				{
					return;
				}

				stsSelectionChanged = value;
				// Only a non-blank selection applies permits; clearing the selection leaves the
				// assigned permits and item 18 as they are.
				if (!string.IsNullOrWhiteSpace(stsSelectionChanged))
				{
					ApplySTSChange(new List<string> { stsSelectionChanged });
				}

				RaisePropertyChanged("STSSelectionChanged");
			}
		}
		/// <summary>
		/// Sets and gets the Message property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public string Message
		{
			get
			{
				return _message;
			}
			set
			{
				if (_message == value)
				{
					return;
				}

				_message = value;
				RaisePropertyChanged("Message");
			}
		}

		/// <summary>
		/// Keeps the message and the route view mutually exclusive.
		/// </summary>
		private void SetShowMessage(bool shouldShowMessage)
		{
			ShouldShowMessage = shouldShowMessage;
			ShouldShowSelectedRoute = !shouldShowMessage;
		}

		public bool ShouldShowMessage
		{
			get
			{
				return _ShouldShowMessage;
			}
			set
			{
				_ShouldShowMessage = value;
				RaisePropertyChanged("ShouldShowMessage"); ;
			}
		}

		public bool ShouldShowSelectedRoute
		{
			get
			{
				return _ShouldShowSelectedRoute;
			}
			set
			{
				_ShouldShowSelectedRoute = value;
				RaisePropertyChanged("ShouldShowSelectedRoute");
			}
		}

		/// <summary>
		/// The marked route is shown only when no message is displayed, waypoints are visible and
		/// at least one waypoint is marked.
		/// </summary>
		public bool ShouldShowMarkedRoute
		{
			get
			{
				return !ShouldShowMessage && ShowWayPoints && MarkedBorderIntersectionItems != null && MarkedBorderIntersectionItems.Any();
			}
		}

		/// <summary>
		/// Sets and gets the AtcRoutePoints property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public string AtcRoutePoints
		{
			get
			{
				return _AtcRoutePoints;
			}
			private set
			{
				if (_AtcRoutePoints == value)
				{
					return;
				}

				_AtcRoutePoints = value;
				RaisePropertyChanged("AtcRoutePoints");
				RaisePropertyChanged(() => ShouldShowMarkedRoute);
			}
		}

		/// <summary>
		/// Sets and gets the SelectedRoute property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public string SelectedRoute
		{
			get
			{
				return _SelectedRoute;
			}
			private set
			{
				if (_SelectedRoute == value)
				{
					return;
				}

				_SelectedRoute = value;
				RaisePropertyChanged("SelectedRoute");
			}
		}

		#endregion //Public Command Properties

		#region Public Methods

		public bool CanAcceptGuideChange(GuideItemChange guideChange)
		{
			return true;
		}

		/// <summary>
		/// The page is valid only when a flight log with a calculated ATC route exists and a border
		/// result is present; because a calculation first sets the collection to null, the page
		/// stays invalid until the filter finishes.
		/// </summary>
		public ValidationState GetValidationState()
		{
			if (_controller.FlightLog == null)
			{
				return ValidationState.Invalid;
			}

			if (string.IsNullOrEmpty(_controller.FlightLog.CalculatedATCRoute))
			{
				return ValidationState.Invalid;
			}

			if (CalculatedCollection == null)
			{
				return ValidationState.Invalid;
			}

			return ValidationState.Valid;
		}

		/// <summary>
		/// A recalculation starts only when the user leaves the Map guide item; every other step
		/// change just records the new item.
		/// </summary>
		public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
		{
			if (lastGuideItem == GuideItemTypes.Map)
			{
				lastGuideItem = selectedGuideType;
				StartCalculateBorderIntersection();
			}
			else
			{
				lastGuideItem = selectedGuideType;
			}
		}

		/// <summary>
		/// Shows the message and drops the current result first, so stale crossings are not
		/// displayed while waiting.
		/// </summary>
		private void StartCalculateBorderIntersection()
		{
			SetShowMessage(true);
			CalculatedCollection = null;

			// If the controller is still calculating, the border calculation is deferred and only
			// the message changes.
			if (controllerIsCalculating)
			{
				Message = "Waiting for flight plan calculations to finish";
				calculateOnControllerCalculatingEnded = true;
			}
			else
			{
				FinishCalculateBorderIntersection();
			}
		}

		/// <summary>
		/// Without a flight log or a calculated route it returns with the message still shown. A
		/// direct-only route shows a prompt, and any other route shows the route and starts
		/// Calculate on a background worker.
		/// </summary>
		private void FinishCalculateBorderIntersection()
		{
			if (_controller.FlightLog == null)
				return;

			if (string.IsNullOrEmpty(_controller.FlightLog.CalculatedATCRoute))
				return;

			if (_controller.FlightLog.CalculatedATCRoute == EFlightRoute.DCTString)
			{
				Message = "Please select route";
				s_Log.Debug("CalculatedATCRoute == 'DCT'");
			}
			else
			{
				SelectedRoute = _controller.FlightLog.CalculatedATCRoute;
				SetShowMessage(false);

				// The worker has no completion handler; results reach the UI through Filter and
				// the property setters.
				var worker = new BackgroundWorker();
				worker.DoWork += (s, e) => Calculate(e);
				worker.RunWorkerAsync();
			}
		}

		#endregion Public Methods

		/// <summary>
		/// Builds a ribbon group that starts collapsed. Its two check boxes are bound two-way to
		/// the filter properties, so toggling them refilters immediately.
		/// </summary>
		public ASRibbonContextPageGroup CreateRibbon()
		{
			ASRibbonContextPageGroup grp = new ASRibbonContextPageGroup();
			grp.Header = "Border Intersection";
			grp.ContextColor = Colors.LightBlue;
			grp.Visibility = Visibility.Collapsed;
			ARibbonPage page = new ARibbonPage("Border Intersection", false);

			ARibbonGroup viewGroup = new ARibbonGroup("View");

			ASRibbonCheckBoxItem viewFirsCheckBox = new ASRibbonCheckBoxItem("FIR Intersections",
																				new Binding("ShowFirIntersections")
																				{
																					Mode = BindingMode.TwoWay,
																					Source = this
																				},
																				new Binding());
			ASRibbonCheckBoxItem viewWayPointsCheckBox = new ASRibbonCheckBoxItem("Way Points",
																					new Binding("ShowWayPoints")
																					{
																						Mode = BindingMode.TwoWay,
																						Source = this
																					},
																					new Binding());

			viewGroup.Items.Add(viewFirsCheckBox);
			viewGroup.Items.Add(viewWayPointsCheckBox);

			page.Groups.Add(viewGroup);

			ARibbonGroup permitGroup = new ARibbonGroup("Permits");

			ASRibbonComboBox permitCombo = new ASRibbonComboBox();
			// Items are bound to stsList itself, so PopulatePermitCombo and
			// UpdateSTSObservableCollection change the combo contents without rebinding.
			permitCombo.Items = stsList;
			// The PropertyChanged trigger pushes each combo selection straight into
			// STSSelectionChanged, which applies the permits at once.
			Binding myBinding = new Binding("STSSelectionChanged")
			{
				Mode = BindingMode.TwoWay,
				Source = this,
				UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
			};
			permitCombo.SelectedItemBinding = myBinding;

			permitGroup.Items.Add(permitCombo);
			page.Groups.Add(permitGroup);

			ARibbonGroup exportGroup = new ARibbonGroup("Export");

			ARibbonBigButtonItem itemConfirm = new ARibbonBigButtonItem("Google Maps PDF or CSV", ExportCommand,
				"Border Intersection - Export Data.png",
				new Binding("ExportIsEnabled")
				{
					Mode = BindingMode.TwoWay,
					Source = this
				},
				null);

			exportGroup.Items.Add(itemConfirm);
			page.Groups.Add(exportGroup);
			grp.Pages.Add(page);
			return grp;
		}

		private void OnCalculateBorderIntersectionException(Exception ex)
		{
			s_Log.CriticalError("Error during calculating border intersections", ex);
		}

		/// <summary>
		/// Runs on a worker thread. Without a licence the collection stays null. A cached route
		/// only refilters; otherwise the result is computed, the STS choices are refreshed and the
		/// result is filtered. Exceptions are logged, and IsCalculating is reset in every case.
		/// </summary>
		private void Calculate(DoWorkEventArgs args)
		{
			IsCalculating = true;
			CalculatedCollection = null;

			// Licence check runs before the cache lookup, so cached results are not shown to an
			// unlicensed user.
			if (!BorderIntersectionManager.IsLicensed(_controller.User))
			{
				IsCalculating = false;
				s_Log.Debug("BorderIntersection license not present, skipping calculations.");
				return;
			}
			
			_calculatedBorderIntersectionItems = null;
			var route = _controller.FlightLog.CalculatedATCRoute;

			ObservableCollection<BorderIntersectionItem> cachedItems;
			bool isCached;
			// Only the lookup is locked; the cached collection is then used outside the lock.
			lock (_calculatedRoutes)
			{
				isCached = _calculatedRoutes.TryGetValue(route, out cachedItems);
			}

			if (isCached)
			{
				_calculatedBorderIntersectionItems = cachedItems;
				Filter(_calculatedBorderIntersectionItems);
				IsCalculating = false;
				s_Log.Debug("Calculation already found for current route, using cache");
				return;
			}

			try
			{
				SelnoTix.Domain.BorderIntersection.User user = CreateUser(_controller.User);
				EFlightSpecification flightSpec = _controller.FlightSpec;
				EFlightLog fligthLog = _controller.FlightLog;
				BorderIntersectionParameters borderIntersectionParameters = CreateBorderIntersectionParameters();

				BorderIntersectionResult intersections = BorderIntersectionManager.CalculateBorderIntersections(user, flightSpec, fligthLog, borderIntersectionParameters, OnCalculateBorderIntersectionException);
				if (intersections != null)
				{
					_calculatedBorderIntersectionItems = intersections.Items;
					PopulatePermitCombo();
					Filter(_calculatedBorderIntersectionItems);
					// Direct-only routes are not cached. The cache stores a new collection holding
					// the unfiltered items, so later changes to the displayed collection do not
					// alter it.
					if (route != EFlightRoute.DCTString)
					{
						lock (_calculatedRoutes)
						{
							_calculatedRoutes[route] = new ObservableCollection<BorderIntersectionItem>(_calculatedBorderIntersectionItems);
						}
					}
				}
				args.Result = CalculatedCollection;
			}
			catch (Exception ex)
			{
				s_Log.CriticalError("Unknown error while calculating border intersection",ex);
			}

			IsCalculating = false;
		}

		/// <summary>
		/// Requests every FIR crossing and every country border crossing; the explicit FIR list is
		/// left empty.
		/// </summary>
		private BorderIntersectionParameters CreateBorderIntersectionParameters()
		{
			return new BorderIntersectionParameters()
			{
				CalculateAllFIRIntersections = true,
				CalculateCountryBorderIntersections = true,
				FirsToCalculateIntersections = new List<Airspace>()
			};
		}

		/// <summary>
		/// Copies the current account name and user name into the domain user type that the border
		/// calculation takes.
		/// </summary>
		private SelnoTix.Domain.BorderIntersection.User CreateUser(global::ASInterfaces.UserInterfaces.IUser user)
		{
			var resultUser = new SelnoTix.Domain.BorderIntersection.User()
			{
				PPSName = user.CurrentAccount.Name,
				PPSUserName = user.UserName.UserName
			};
			return resultUser;
		}

		private static void response_PermitChanged(object sender, EventArgs e)
		{
		}

		private static void ClearPermitsIn(IEnumerable<BorderIntersectionItem> intersections)
		{
			if (intersections == null)
			{
				return;
			}

			foreach (var intersection in intersections)
			{
				intersection.Permit = string.Empty;
			}
		}

		/// <summary>
		/// Rebuilds item 18 from the controller's combined remarks, then adds "STS/x" for each
		/// selected value and "RMK/p" for each distinct non-blank permit on the displayed items.
		/// For example, permits P1, P1 and P2 give RMK/P1 and RMK/P2.
		/// </summary>
		private void ApplyItem18Changes(IEnumerable<string> selectedList)
		{
			if (_controller.FlightSpec == null || _controller.FlightSpec.ATCOtherInfoItem18 == null || selectedList == null)
			{
				return;
			}

			// The list is cleared and replaced under the lock, so two rebuilds cannot interleave
			// and leave doubled remarks.
			lock (remarkLock)
			{
				_controller.FlightSpec.ATCOtherInfoItem18.Clear();
				_controller.FlightSpec.ATCOtherInfoItem18 = _controller.GetCombinedATCRemarks(_controller.FlightSpec);
			}

			foreach (string sts in selectedList)
			{
				_controller.FlightSpec.ATCOtherInfoItem18.Append(string.Format("STS/{0}", sts));
			}

			var permitList = new List<string>();
			// Only the displayed, filtered items contribute permits; permits on hidden items are
			// not written.
			foreach (var borderIntersectionItem in (CalculatedCollection ?? new ObservableCollection<BorderIntersectionItem>()).Where(x => !string.IsNullOrWhiteSpace(x.Permit)))
			{
				if (!permitList.Contains(borderIntersectionItem.Permit))
				{
					_controller.FlightSpec.ATCOtherInfoItem18.Append(string.Format("RMK/{0}", borderIntersectionItem.Permit));
				}

				permitList.Add(borderIntersectionItem.Permit);
			}

			_controller.RaiseFlightLogChangedEvent();
		}

		private void ApplySTSChange(List<string> selectedList)
		{
			try
			{
				_reactToPermitChange = false;
				var list = new List<IBorderIntersectionPermit>();
				if (selectedList != null)
				{
					foreach (string sts in selectedList)
					{
						list.AddRange(_permitList.Where(ePermit => ePermit.STS != null && ePermit.STS.Contains(sts)));
					}
				}

				ApplyPermits(list, CalculatedCollection);
				ApplyItem18Changes(selectedList);
			}
			finally
			{
				_reactToPermitChange = true;
			}
		}

		/// <summary>
		/// First clears every permit in the target, then assigns permits only to start, end and
		/// border points. Position 0 is matched by departure country against CountryISO, the last
		/// position by destination country, and any other position by permit country against the
		/// item's entry area. Nothing happens when the target is null or empty.
		/// </summary>
		private void ApplyPermits(List<IBorderIntersectionPermit> from, IList<BorderIntersectionItem> to)
		{
			if (to == null || !to.Any())
			{
				return;
			}

			ClearPermitsIn(to);
			if (from == null || !from.Any())
			{
				return;
			}

			for (int index = 0; index <= to.Count() - 1; index++)
			{
				if (to[index].BorderIntersectionItemType == BorderIntersectionItemType.BorderPoint ||
					to[index].BorderIntersectionItemType == BorderIntersectionItemType.StartPoint ||
					to[index].BorderIntersectionItemType == BorderIntersectionItemType.EndPoint)
				{
					BorderIntersectionItem currentItem = to[index];
					foreach (IBorderIntersectionPermit borderIntersectionPermit in from)
					{
						// First and last are decided by position in the filtered, distance-ordered
						// list, not by item type, so filtering can change which rule an item falls
						// under.
						if (index == 0)
						{
							if (borderIntersectionPermit.DepartureCountryCode == null || string.IsNullOrWhiteSpace(borderIntersectionPermit.DepartureCountryCode.Code))
							{
								continue;
							}
							if (!borderIntersectionPermit.DepartureCountryCode.Code.Equals(currentItem.CountryISO))
							{
								continue;
							}
						}
						else if (index == (to.Count() -1))
						{
							if (borderIntersectionPermit.DestinationCountryCode == null || string.IsNullOrWhiteSpace(borderIntersectionPermit.DestinationCountryCode.Code))
							{
								continue;
							}
							if (!borderIntersectionPermit.DestinationCountryCode.Code.Equals(currentItem.CountryISO))
							{
								continue;
							}
						}
						else
						{
							// A middle item without an entry area, or a permit without a country
							// code, is never matched.
							if (borderIntersectionPermit.CountryCode == null || currentItem.CountryEntryArea == null || String.IsNullOrWhiteSpace(borderIntersectionPermit.CountryCode.Code) || !borderIntersectionPermit.CountryCode.Code.Equals(currentItem.CountryEntryArea.Code))
							{
								continue;
							}
						}

						// Several matching permits are joined with spaces; for example, A1 then B2
						// gives "A1 B2".
						currentItem.Permit = string.IsNullOrEmpty(currentItem.Permit) ? borderIntersectionPermit.Permit : currentItem.Permit + " " + borderIntersectionPermit.Permit;
					}
				}
			}
		}

		/// <summary>
		/// Builds the filter query on a worker and creates the collection in the completion
		/// handler, which BackgroundWorker runs on the context captured when RunWorkerAsync is
		/// called. A null input leaves everything unchanged.
		/// </summary>
		private void Filter(IEnumerable<BorderIntersectionItem> input)
		{
			if (input == null)
			{
				return;
			}

			IsCalculating = true;
			var filterWorker = new BackgroundWorker();
			// The flag checks run here, but Where and OrderBy are deferred, so the items are
			// actually enumerated and sorted when the ObservableCollection is built in the
			// completion handler.
			filterWorker.DoWork += (sender, args) =>
			{
				IEnumerable<BorderIntersectionItem> res = input;
				if (!ShowWayPoints)
				{
					res = res.Where(r => r.BorderIntersectionItemType != BorderIntersectionItemType.WayPoint);
				}
				if (!ShowFirIntersections)
				{
					res = res.Where(r => r.BorderIntersectionItemType != BorderIntersectionItemType.FirIntersection);
				}
				args.Result = res.OrderBy(p => p.DistanceFromStart);
			};
			// If no ordered result arrives, an empty collection is assigned rather than null, so
			// export stays enabled.
			filterWorker.RunWorkerCompleted += (sender, args) =>
			{
				var orderedEnumerable = args.Result as IOrderedEnumerable<BorderIntersectionItem>;
				CalculatedCollection = orderedEnumerable != null ? new ObservableCollection<BorderIntersectionItem>(orderedEnumerable) : new ObservableCollection<BorderIntersectionItem>();
				IsCalculating = false;
			};
			filterWorker.RunWorkerAsync();
		}

		/// <summary>
		/// Replaces the STS choices with the given list in the completion handler; a null list
		/// empties the combo.
		/// </summary>
		public void UpdateSTSObservableCollection(IEnumerable<string> list)
		{
			var sbw = new BackgroundWorker();
			sbw.DoWork += (sender, args) =>
			{
				args.Result = list;
			};
			sbw.RunWorkerCompleted += (sender, args) =>
			{
				var enumerable = args.Result as IEnumerable<string>;
				stsList.Clear();
				foreach (string sts in enumerable ?? Enumerable.Empty<string>())
				{
					stsList.Add(sts);
				}
			};
			sbw.RunWorkerAsync();
		}

		/// <summary>
		/// Lets the user pick a PDF, CSV or KML file, whose default name comes from the flight
		/// specification. The format is chosen from the extension, and a cancelled dialog writes
		/// nothing.
		/// </summary>
		private void ExecuteExport()
		{
			Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
			dlg.Filter = "PDF file (*.pdf)|*.pdf|Comma seperated file - UTF8 (*.csv)|*.csv|Google maps file (*.kml)|*.kml";
			dlg.FileName = _controller.FlightSpec.CreateDefaultFilename();

			// Show save file dialog box
			var result = dlg.ShowDialog();

			// Process save file dialog box results
			if (result == false)
			{
				return;
			}
			IsCalculating = true;
			try
			{
				// Marked waypoints, in marking order, are exported when present; otherwise every
				// displayed item is exported.
				var addThese = MarkedBorderIntersectionItems != null && MarkedBorderIntersectionItems.Any() ? MarkedBorderIntersectionItems : CalculatedCollection.ToList();

				// Save document
				switch (Path.GetExtension(dlg.FileName))
				{
					// Matching is exact on the lowercase extension returned by Path.GetExtension;
					// any other extension writes no file.
					case ".csv":
						CsvFileWriter.WriteCsvFile(dlg.FileName, addThese);
						break;
					case ".kml":
						KmlFileWriter.WriteKMLFile(dlg.FileName, addThese);
						break;
					case ".pdf":
						PdfFileWriter.WritePdfFile(dlg.FileName, addThese);
						break;
				}
			}
			catch (Exception ex)
			{
				// Writer failures are only shown to the user, and IsCalculating is reset
				// afterwards either way.
				MessageBox.Show(ex.Message);
			}
			IsCalculating = false;
		}
	}
}
