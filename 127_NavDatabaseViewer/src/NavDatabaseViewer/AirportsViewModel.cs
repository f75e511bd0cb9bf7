/*
 * A WPF view model for browsing airports in a navigation database and the distances stored for
 * their procedures. Choosing an airport loads its terminal points, its SID, STAR and approach
 * procedures, and its additional procedure distances. Choosing a procedure lists its runway
 * connections, choosing a runway builds the transition list, and choosing a transition draws its
 * path on the map, computes its length and looks up any extra distance. Each step runs inside a
 * property setter, so selections are expected in the order airport, procedure, runway, transition.
 * Commands open and close a window for editing an additional distance, and removing entries from
 * the distance collection asks for confirmation before they are deleted through the data provider.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASUnits.Length;
using ASConfiguration;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls.Map;

namespace NavDatabaseViewer
{
    /// <summary>
    /// Keeps the selection cascade and the map, distance and edit state in one place; most setters
    /// only act when the value actually changes.
    /// </summary>
    public class AirportsViewModel : NavDataViewModelBase
    {
        private SelnoTix.NavigationDatabase.Route.NavigationRepository m_NAVRepo;
        private ObservableCollection<EAirport> m_Airports;
        private ObservableCollection<ETerminalPoint> m_TerminalPoints;
        private IAirport m_SelectedAirport;
        private List<ERunway> m_Runways;
        /// <summary>
        /// Procedures of the selected airport wrapped as view items, in the order built by
        /// UpdateSidStars.
        /// </summary>
        private ObservableCollection<SIDSTARViewItem> m_SIDSTARs;
        /// <summary>
        /// Map elements for the current transition: text labels plus one polyline, kept in one
        /// collection instance that is cleared and refilled.
        /// </summary>
        private ObservableCollection<FrameworkElement> m_SIDSTARMapLines;
        private double m_SIDSTARDistance;
        /// <summary>
        /// Transitions for the current procedure and runway; set to null whenever either of those
        /// is missing.
        /// </summary>
        private List<SIDSTARUIWrapper> m_SelectedSIDSTARList;

        private bool m_ShouldShowMissedApproach;
        private IRunway m_SelectedRunwayConnection;
        private SIDSTARUIWrapper m_SelectedTransition;
        private SIDSTARViewItem m_SelectedProcedure;
        private List<IRunway> m_RunwayConnectionsList;
        private ObservableCollection<ESIDSTARPoint> m_ProcedurePath;
        private ObservableCollection<IAdditionalProcedureDistance> m_AdditionalDistances;
        private RelayCommand m_MaintainAdditionalDistanceCommand;
        private RelayCommand m_AdditionalDistance_OkCommand;
        private double m_AdditionalDistanceValue;
        private RelayCommand m_AdditionalDistance_CancelCommand;
        private bool m_ShouldShowMaintainAdditionalDistanceWindow;
        private string m_AdditionalDistanceText;
        /// <summary>
        /// Created once in the constructor and handed to each SIDSTARViewItem, so all items and
        /// lookups share it.
        /// </summary>
        private AdditionalProcedureDistanceDataProvider _additionalProcedureDistanceDataProvider;
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="parent">Parent viewmodel</param>
        public AirportsViewModel(NavDatabasesViewModel parent, SelnoTix.NavigationDatabase.Route.NavigationRepository navRepo) : base(parent)
        {
            // Must exist before any transition is chosen, because the SelectedTransition setter
            // clears and fills this collection without checking it for null.
            SIDSTARMapLines = new ObservableCollection<FrameworkElement>();
            m_NAVRepo = navRepo;
            // Copies the repository's airports into a new observable collection for binding.
            Airports = new ObservableCollection<SelnoTix.NavigationDatabase.Entity.EAirport>(m_NAVRepo.Airports);
            // The provider wraps the distances manager of the parent's associated user; it must be
            // created before RefreshAdditionalDistances uses it.
            _additionalProcedureDistanceDataProvider = new AdditionalProcedureDistanceDataProvider(EApplication.UserInstance(Parent.AssociatedUser).AdditionalProcedureDistancesManager);
            // No airport is selected yet, so this loads every stored additional distance.
            RefreshAdditionalDistances();
        }

        #region Event Handlers
        /// <summary>
        /// Raised after each transition change with a rectangle around the new map elements, so the
        /// view can fit the map to them.
        /// </summary>
        public event EventHandler<BestViewEventArgs> SIDSTARBestViewChanged;
        #endregion

        #region Public Properties

        public ObservableCollection<EAirport> Airports
        {
            get { return m_Airports; }
            set
            {
                if (Airports != value)
                {
                    m_Airports = value;
                    RaisePropertyChanged(() => Airports);
                }
            }
        }
        public ObservableCollection<ETerminalPoint> TerminalPoints
        {
            get { return m_TerminalPoints; }
            set
            {
                if (TerminalPoints != value)
                {
                    m_TerminalPoints = value;
                    RaisePropertyChanged(() => TerminalPoints);
                }
            }
        }

        /// <summary>
        /// Changing the airport reloads procedures and distances only when the new value is not
        /// null; terminal points are rebuilt in either case.
        /// </summary>
        public IAirport SelectedAirport
        {
            get { return m_SelectedAirport; }
            set
            {
                if (SelectedAirport != value)
                {
                    m_SelectedAirport = value;
                    RaisePropertyChanged(() => SelectedAirport);
                    if (SelectedAirport != null)
                    {
                        RefreshSidStars();
                        RefreshAdditionalDistances();
                    }

                    // Runs even when the selection is cleared, and in that case every terminal
                    // point in the repository is shown.
                    TerminalPoints = new ObservableCollection<ETerminalPoint>(UpdateTerminalPoints());
                }
            }
        }

        /// <summary>
        /// With no airport this returns the repository's whole list; otherwise it keeps the points
        /// whose airport identifier equals the selected airport's identifier.
        /// </summary>
        private List<ETerminalPoint> UpdateTerminalPoints()
        {
            if (SelectedAirport == null)
            {
                return m_NAVRepo.TerminalPoints;
            }
            return m_NAVRepo.TerminalPoints.Where(t => t.Airport.Identifier == SelectedAirport.Identifier).ToList();
        }


        public List<ERunway> Runways
        {
            get { return m_Runways; }
            set
            {
                if(Runways != value)
                {
                    m_Runways = value;
                    RaisePropertyChanged(() => Runways);
                }
            }
        }

        public ObservableCollection<SIDSTARViewItem> SIDSTARs
        {
            get { return m_SIDSTARs; }
            set
            {
                if (SIDSTARs != value)
                {
                    m_SIDSTARs = value;
                    RaisePropertyChanged(() => SIDSTARs);
                }
            }
        }
        /// <summary>
        /// Unlike the other setters this one has no equality check, so assigning the same
        /// collection still raises a change.
        /// </summary>
        public ObservableCollection<FrameworkElement> SIDSTARMapLines
        {
            get { return m_SIDSTARMapLines; }
            set
            {
                m_SIDSTARMapLines = value;
                RaisePropertyChanged(() => SIDSTARMapLines);
            }
        }

        /// <summary>
        /// TotalProcedureDistance is derived from this value, so its change is raised here as well.
        /// </summary>
        public double SIDSTARDistance
        {
            get { return m_SIDSTARDistance; }
            set
            {
                if (SIDSTARDistance != value)
                {
                    m_SIDSTARDistance = value;
                    RaisePropertyChanged(() => SIDSTARDistance);
                    RaisePropertyChanged(() => AdditionalDistanceValue);
                    RaisePropertyChanged(() => TotalProcedureDistance);
                }
            }
        }
        public List<SIDSTARUIWrapper> SelectedSIDSTARList
        {
            get { return m_SelectedSIDSTARList; }
            set
            {
                if(SelectedSIDSTARList != value)
                {
                    m_SelectedSIDSTARList = value;
                    RaisePropertyChanged(() => SelectedSIDSTARList);
                }
            }
        }


        /// <summary>
        /// Changing the flag re-applies the current runway so the transition list is rebuilt with
        /// or without the missed approach.
        /// </summary>
        public bool ShouldShowMissedApproach
        {
            get { return m_ShouldShowMissedApproach; }
            set
            {
                m_ShouldShowMissedApproach = value;
                RaisePropertyChanged(() => ShouldShowMissedApproach);
                // The runway setter ignores an assignment of the same value, so nulling it first
                // forces the second assignment through and rebuilds SelectedSIDSTARList.
                var temp = SelectedRunwayConnection;
                if (temp != null)
                {
                    SelectedRunwayConnection = null;
                    //Temporaily null the value to trigger a refresh of the data
                    //We need to filter by whether or not we are going to show the missed approach.
                }
                // When temp is null this assignment matches the current value and does nothing.
                SelectedRunwayConnection = temp;
            }
        }

        /// <summary>
        /// Setting a runway builds the transition list from the selected procedure, the runway and
        /// the missed-approach flag.
        /// </summary>
        public IRunway SelectedRunwayConnection
        {
            get { return m_SelectedRunwayConnection; }
            set
            {
                if (SelectedRunwayConnection != value)
                {
                    m_SelectedRunwayConnection = value;
                    RaisePropertyChanged(() => SelectedRunwayConnection);

                    // When either the runway or the procedure is missing, the transition list is
                    // cleared before leaving early.
                    if (SelectedRunwayConnection == null || SelectedProcedure == null)
                    {   //Either the connection or procedure is missing - we shouldn't know any transition points.
                        SelectedSIDSTARList = null;
                        return;
                    }
                    SelectedSIDSTARList = SIDSTARUIWrapper.GetSidStarUIWrapperList(SelectedProcedure.SidStar, SelectedRunwayConnection, ShouldShowMissedApproach);
                }
            }
        }
        /// <summary>
        /// A new transition rebuilds the map lines first, reports the best view, and then sets the
        /// path, procedure distance and additional distance; with a transition selected,
        /// SelectedProcedure and SelectedRunwayConnection are read without null checks.
        /// </summary>
        public SIDSTARUIWrapper SelectedTransition
        {
            get { return m_SelectedTransition; }
            set
            {
                if(SelectedTransition != value)
                {
                    m_SelectedTransition = value;
                    RaisePropertyChanged(() => SelectedTransition);

                    // The existing collection is emptied and refilled rather than replaced, so
                    // views bound to it keep receiving collection changes.
                    SIDSTARMapLines.RemoveAll();
                    UpdateSIDSTARMapLines().ForEach(l => SIDSTARMapLines.Add(l));
                    // When the transition is null the collection is empty at this point, and the
                    // best view is computed over no elements.
                    var bestView = GetBestView(new Size(0.01, 0.01), SIDSTARMapLines);
                    RaiseSIDSTARBestViewChanged(bestView);
                    if (SelectedTransition != null)
                    {
                        ProcedurePath = new ObservableCollection<ESIDSTARPoint>(SelectedTransition.Path.Points);
                        // Procedure length from the runway to the transition's enroute point,
                        // converted to nautical miles, with the missed approach counted according
                        // to the flag.
                        SIDSTARDistance = SelectedProcedure.Distance(SelectedRunwayConnection, SelectedTransition.EnrouteTransitionPoint, ShouldShowMissedApproach).In<NauticalMile>();
                        // Must come after ProcedurePath is set, because GetAdditionalDistance
                        // reads LastPoint, which is taken from ProcedurePath.
                        AdditionalDistanceValue = GetAdditionalDistance();
                        // Formatted with the invariant culture, so the decimal separator is always
                        // a dot.
                        AdditionalDistanceText = AdditionalDistanceValue.ToString(CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        ProcedurePath = null;
                        SIDSTARDistance = 0;
                        AdditionalDistanceValue = 0;
                        // An empty string is accepted by the AdditionalDistanceText setter, so
                        // this clears the edit text.
                        AdditionalDistanceText = "";
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0.0 unless a procedure, runway, transition and last path point all exist;
        /// otherwise the provider looks the distance up by airport, procedure, runway and last
        /// point.
        /// </summary>
        private double GetAdditionalDistance()
        {
            if ((SelectedProcedure == null) || (SelectedRunwayConnection == null) || (SelectedTransition == null) || (LastPoint == null))
            {
                return 0.0;
            }
            return _additionalProcedureDistanceDataProvider.GetAdditionalDistance(SelectedAirport, SelectedProcedure.SidStar, SelectedRunwayConnection, LastPoint);
        }

        /// <summary>
        /// True only for a selected procedure whose type is Approach; false when nothing is
        /// selected.
        /// </summary>
        public bool IsSelectedProcedureApproachType
        {
            get
            {
                if (SelectedProcedure == null)
                {
                    return false;
                }

                if (SelectedProcedure.Type == ESIDSTAR.SIDSTARType.Approach)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// A new procedure discards the transition list and path and replaces the runway choices;
        /// the current runway selection is not changed here.
        /// </summary>
        public SIDSTARViewItem SelectedProcedure
        {
            get { return m_SelectedProcedure; }
            set
            {
                if(SelectedProcedure != value)
                {
                    m_SelectedProcedure = value;
                    RaisePropertyChanged(() => SelectedProcedure);
                    // IsSelectedProcedureApproachType is derived from this property and has no
                    // setter, so its change is raised here.
                    RaisePropertyChanged(() => IsSelectedProcedureApproachType);
                    SelectedSIDSTARList = null; // We need to "refresh" this too.
                    // The ProcedurePath setter also raises LastPoint, so bindings to the last
                    // point clear as well.
                    ProcedurePath = null;
                    if(SelectedProcedure != null)
                    {
                        RunwayConnectionsList = SelectedProcedure.RunwayConnections;
                    }
                    else
                    {
                        RunwayConnectionsList = null;
                    }
                }
            }
        }

        public List<IRunway> RunwayConnectionsList
        {
            get { return m_RunwayConnectionsList; }
            set
            {
                if(RunwayConnectionsList != value)
                {
                    m_RunwayConnectionsList = value;
                    RaisePropertyChanged(() => RunwayConnectionsList);
                }
            }
        }

        /// <summary>
        /// LastPoint is derived from this path, so its change is raised together with the path's.
        /// </summary>
        public ObservableCollection<ESIDSTARPoint> ProcedurePath
        {
            get { return m_ProcedurePath; }
            set
            {
                if (ProcedurePath != value)
                {
                    m_ProcedurePath = value;
                    RaisePropertyChanged(() => ProcedurePath);
                    RaisePropertyChanged(() => LastPoint);
                }
            }
        }

        /// <summary>
        /// Last point of the procedure path, or null when the path is null or empty.
        /// </summary>
        public ESIDSTARPoint LastPoint
        {
            get
            {
                if(ProcedurePath != null && ProcedurePath.Any())
                {
                    return ProcedurePath.ToList().Last();
                }
                return null;
            }
        }
        private void RaiseSIDSTARBestViewChanged(LocationRect bestView)
        {
            // Copying the delegate to a local means it cannot become null between the check and
            // the call.
            var handler = SIDSTARBestViewChanged;
            if (handler != null)
            {
                var args = new BestViewEventArgs {BestView = bestView};
                handler(this, args);
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Rebuilds the procedure list for the selected airport; with no airport selected it
        /// becomes empty.
        /// </summary>
        private void RefreshSidStars()
        {
            var sidStarList = UpdateSidStars();
            SIDSTARs = new ObservableCollection<SIDSTARViewItem>(GetSidStarViewItems(sidStarList));
        }

        /// <summary>
        /// Returns an empty list for null or empty input; otherwise each procedure is wrapped
        /// together with the shared distance provider.
        /// </summary>
        private List<SIDSTARViewItem> GetSidStarViewItems(IEnumerable<ESIDSTAR> sidStarList)
        {
            var viewItems = new List<SIDSTARViewItem>();
            if (sidStarList == null || !sidStarList.Any())
            {
                return viewItems;
            }

            foreach (var sidStar in sidStarList)
            {
                viewItems.Add(new SIDSTARViewItem(sidStar, _additionalProcedureDistanceDataProvider));
            }
            return viewItems;
        }

        /// <summary>
        /// With no airport this shows every stored distance; otherwise only the selected airport's
        /// distances, sorted.
        /// </summary>
        private void RefreshAdditionalDistances()
        {
            if (SelectedAirport == null)
            {
                AdditionalDistances = new ObservableCollection<IAdditionalProcedureDistance>(_additionalProcedureDistanceDataProvider.GetAllAdditionalProcedureDistances());
            }
            else
            {
                AdditionalDistances = new ObservableCollection<IAdditionalProcedureDistance>(UpdateAdditionalDistances(SelectedAirport));
            }
        }
        #endregion

        #region Additional Distance
        /// <summary>
        /// The removal handler moves from the old collection to the new one, so removals from a
        /// replaced collection no longer trigger deletes.
        /// </summary>
        public ObservableCollection<IAdditionalProcedureDistance> AdditionalDistances
        {
            get
            {
                return m_AdditionalDistances;
            }
            set
            {
                if (m_AdditionalDistances != null)
                {
                    m_AdditionalDistances.CollectionChanged -= AdditionalDistancesOnCollectionChanged;
                }

                m_AdditionalDistances = value;

                m_AdditionalDistances.CollectionChanged += AdditionalDistancesOnCollectionChanged;

                RaisePropertyChanged("AdditionalDistances");
            }
        }

        /// <summary>
        /// Only Remove actions are handled; added or replaced items are ignored.
        /// </summary>
        private void AdditionalDistancesOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs notifyCollectionChangedEventArgs)
        {
            if (notifyCollectionChangedEventArgs.Action == NotifyCollectionChangedAction.Remove)
            {
                var deletedAdditionalDistances = notifyCollectionChangedEventArgs.OldItems.OfType<IAdditionalProcedureDistance>().ToList();
                // The number of removed items is shown in the prompt; if the user declines,
                // nothing is deleted from the store.
                if (AskUserToConfirmDelete(deletedAdditionalDistances.Count))
                {
                    // The deletes run on a task, but Wait blocks until every delete has finished,
                    // so the handler returns only after all of them are done.
                    var t = new Task(() =>
                        {
                            foreach (var additionalDistance in deletedAdditionalDistances)
                            {
                                _additionalProcedureDistanceDataProvider.DeleteAdditionalDistance(additionalDistance);
                            }
                        });
                    t.Start();
                    t.Wait();
                }
            }
        }

        /// <summary>
        /// Builds the list in a fixed order: non-approach STARs, then approaches, then SIDs. For
        /// example, 2 STARs, 1 approach and 3 SIDs give 6 items in that order; with no airport the
        /// list is empty.
        /// </summary>
        private IEnumerable<ESIDSTAR> UpdateSidStars()
        {
            var sidStars = new List<ESIDSTAR>();
            if (SelectedAirport != null)
            {
                sidStars.AddRange(m_NAVRepo.GetSTARListForAirport(SelectedAirport, null, "").Where(s => s.Type != ESIDSTAR.SIDSTARType.Approach));

                sidStars.AddRange(m_NAVRepo.GetSTARListForAirport(SelectedAirport, null, "").Where(s => s.Type == ESIDSTAR.SIDSTARType.Approach));
                
                sidStars.AddRange(m_NAVRepo.GetSIDListForAirport(SelectedAirport, null, false, ""));
            }
            return sidStars;
        }

        /// <summary>
        /// Builds one blue polyline of thickness 1 through the transition, plus one text label per
        /// location. For example, a STAR with 3 points and the missed approach hidden gives 4 line
        /// locations, 4 labels and 5 elements in all.
        /// </summary>
        private List<FrameworkElement> UpdateSIDSTARMapLines()
        {
            var mapLines = new List<FrameworkElement>();
            if (SelectedTransition != null)
            {
                //Create line
                var line = new MapPolyline();
                line.Points = new LocationCollection();
                line.StrokeThickness = 1;
                line.Stroke = new SolidColorBrush(Colors.Blue);
                // A SID starts at the runway, so the runway position is the first location and
                // gets a label.
                if(SelectedProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    var start = new Location()
                    {
                        Latitude = SelectedRunwayConnection.Position.Latitude,
                        Longitude = SelectedRunwayConnection.Position.Longitude
                    };
                    line.Points.Add(start);
                    var runwayText = new TextBlock();
                    runwayText.Text = SelectedRunwayConnection.Identifier;
                    MapLayer.SetLocation(runwayText, start);
                    mapLines.Add(runwayText);
                }
                // Each path point adds a location, carrying the point's identifier as its
                // description, and a label at that location.
                foreach (var point in SelectedTransition.Path.Points)
                {
                    var stop = new Location() { Longitude = point.Position.Longitude, Latitude = point.Position.Latitude, Description = point.Identifier };
                    line.Points.Add(stop);
                    var pointText = new TextBlock();
                    pointText.Text = point.Identifier;
                    MapLayer.SetLocation(pointText, stop);
                    mapLines.Add(pointText);
                }
                // A STAR ends at the runway, but that last leg is left out when the missed
                // approach is shown.
                if(!ShouldShowMissedApproach && SelectedProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.STAR)
                {
                    var end = new Location()
                    {
                        Latitude = SelectedRunwayConnection.Position.Latitude,
                        Longitude = SelectedRunwayConnection.Position.Longitude
                    };
                    line.Points.Add(end);
                    var runwayText = new TextBlock();
                    runwayText.Text = SelectedRunwayConnection.Identifier;
                    MapLayer.SetLocation(runwayText, end);
                    mapLines.Add(runwayText);
                }
                // The polyline is added after all the labels.
                mapLines.Add(line);
            }
            return mapLines;
        }
        #endregion

        #region Maintain Additional Distance

        /// <summary>
        /// Created on first access and cached; it can run only when
        /// ShowMaintainAdditionalDistanceWindow_CanExecute allows it.
        /// </summary>
        public RelayCommand MaintainAdditionalDistanceCommand
        {
            get
            {
                return m_MaintainAdditionalDistanceCommand ?? (m_MaintainAdditionalDistanceCommand = new RelayCommand(ShowMaintainAdditionalDistanceWindow, ShowMaintainAdditionalDistanceWindow_CanExecute));
            }
        }

        public RelayCommand AdditionalDistance_OkCommand
        {
            get
            {
                return m_AdditionalDistance_OkCommand ??
                    (m_AdditionalDistance_OkCommand = new RelayCommand(UpdateAdditionalDistance, 
                                                                       UpdateAdditionalDistance_CanExecute));
            }
        }

        /// <summary>
        /// Parses the edit text with a fallback of 0.0, stores the value through the user's
        /// distances manager by airport, procedure identifier, runway and last point identifier,
        /// and then closes the edit window. It relies on a procedure, runway and last point being
        /// set.
        /// </summary>
        private void UpdateAdditionalDistance()
        {
            if (string.IsNullOrEmpty(m_AdditionalDistanceText))
            {
                AdditionalDistanceValue = 0;
            }
            AdditionalDistanceValue = PPSNumbers.ParsePPSDouble(AdditionalDistanceText, 0.0);            
            EApplication.UserInstance(Parent.AssociatedUser).AdditionalProcedureDistancesManager.UpdateAdditionalDistance(SelectedAirport, SelectedProcedure.Identifier, SelectedRunwayConnection, LastPoint.Identifier, AdditionalDistanceValue);
            ShouldShowMaintainAdditionalDistanceWindow = false;
        }

        /// <summary>
        /// Distances for one airport, sorted by procedure identifier, then runway identifier, then
        /// point identifier.
        /// </summary>
        private List<IAdditionalProcedureDistance> UpdateAdditionalDistances(IAirport airport)
        {
            return _additionalProcedureDistanceDataProvider.GetAdditionalProcedureDistancesForAirport(airport).OrderBy(l => l.ProcedureIdentifier).ThenBy(l => l.Runway.Identifier).ThenBy(l => l.PointIdentifier).ToList();
        }

        /// <summary>
        /// No equality check: every assignment raises this value and the two properties derived
        /// from it.
        /// </summary>
        public double AdditionalDistanceValue
        {
            get
            {
                return
                    m_AdditionalDistanceValue;
            }
            set
            {
                m_AdditionalDistanceValue = value;
                RaisePropertyChanged("AdditionalDistanceValue");
                RaisePropertyChanged(() => ShouldShowAdditionalDistance);
                RaisePropertyChanged(() => TotalProcedureDistance);
            }
        }

        /// <summary>
        /// OK is always enabled; text that does not parse is already rejected by the
        /// AdditionalDistanceText setter.
        /// </summary>
        private bool UpdateAdditionalDistance_CanExecute()
        {
            return true;
        }

        public RelayCommand AdditionalDistance_CancelCommand
        {
            get
            {
                return m_AdditionalDistance_CancelCommand ?? (m_AdditionalDistance_CancelCommand = new RelayCommand(IgnoreAdditionalDistance, IgnoreAdditionalDistance_CanExecute));
            }
        }

        /// <summary>
        /// Cancel discards edits by rewriting the text from the stored value, formatted with the
        /// current culture, and closes the window.
        /// </summary>
        private void IgnoreAdditionalDistance()
        {
            AdditionalDistanceText = AdditionalDistanceValue.ToString();
            ShouldShowMaintainAdditionalDistanceWindow = false;
        }

        private bool IgnoreAdditionalDistance_CanExecute()
        {
            return true;
        }

        private void ShowMaintainAdditionalDistanceWindow()
        {
            ShouldShowMaintainAdditionalDistanceWindow = true;
        }

        /// <summary>
        /// Editing is offered only for a STAR that is not an approach, with a transition selected,
        /// and only when the parent allows the user to edit data.
        /// </summary>
        private bool ShowMaintainAdditionalDistanceWindow_CanExecute()
        {
            return (SelectedProcedure != null) && (SelectedProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.STAR) && (SelectedProcedure.Type != ESIDSTAR.SIDSTARType.Approach) && (SelectedTransition != null) && CanUserEditData();
        }

        private bool CanUserEditData()
        {
            return Parent.CanUserEditData();
        }

        /// <summary>
        /// No equality check, so setting it always raises a change to show or hide the window.
        /// </summary>
        public bool ShouldShowMaintainAdditionalDistanceWindow
        {
            get
            {
                return m_ShouldShowMaintainAdditionalDistanceWindow;
            }
            set
            {
                m_ShouldShowMaintainAdditionalDistanceWindow = value;
                RaisePropertyChanged("ShouldShowMaintainAdditionalDistanceWindow");
            }
        }

        /// <summary>
        /// Null or empty text, or text that parses as a double, is stored; anything else is
        /// dropped. The change is raised either way, so a bound field reverts to the kept text:
        /// "12.5" is kept, while "12x" leaves the previous text.
        /// </summary>
        public string AdditionalDistanceText
        {
            get { return m_AdditionalDistanceText; }
            set
            {
                if (String.IsNullOrEmpty(value) || IsValueDecimalNumber(value))
                {
                    m_AdditionalDistanceText = value;
                }
                RaisePropertyChanged("AdditionalDistanceText");
                RaisePropertyChanged(() => ShouldShowAdditionalDistance);
                RaisePropertyChanged(() => TotalProcedureDistance);
            }
        }

        /// <summary>
        /// Procedure length plus the extra distance, for example 42.3 + 5 = 47.3.
        /// </summary>
        public double TotalProcedureDistance
        {
            get { return SIDSTARDistance + AdditionalDistanceValue; }
        }

        /// <summary>
        /// True only when the additional distance is strictly greater than zero.
        /// </summary>
        public bool ShouldShowAdditionalDistance
        {
            get { return (AdditionalDistanceValue > 0.0); } 
        }

        /// <summary>
        /// Double.TryParse without a format provider uses the current culture, so the accepted
        /// decimal separator follows the user's settings.
        /// </summary>
        private bool IsValueDecimalNumber(string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                return false;
            }

            var result = 0.0;
            if (Double.TryParse(value, out result))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false without asking when the count is zero or less; for 3 the prompt reads "You
        /// are about to delete 3 records. Continue?", and only a Yes answer returns true.
        /// </summary>
        protected bool AskUserToConfirmDelete(int numberOfRecordsToDelete)
        {
            const string cQuestion = "You are about to delete ";
            const string cTitle = "Confirm delete";

            if (numberOfRecordsToDelete <= 0)
            {
                return false;
            }

            var question = cQuestion;

            if (numberOfRecordsToDelete == 1)
            {
                question += "1 record. ";
            }
            else
            {
                question += string.Format("{0} records. ", numberOfRecordsToDelete);
            }

            question += "Continue?";

            if (MessageBox.Show(question, cTitle, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
            {
                return true;
            }

            return false;
        }
        #endregion
    }
}
