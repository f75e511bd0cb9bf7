/*
 * Backs the airway browser: it loads every airway and all waypoints from the navigation
 * repository, lets the user pick an airway directly or find the airways shared by two chosen
 * waypoints, and turns the chosen airway into map elements. Selecting through SelectedAirway or
 * SelectedCommonAirway rebuilds that airway's segment list and then calls
 * AfterSelectedAirwayChanged. That method clears DirectionList, rebuilds AirwayLines through
 * UpdateAirwayLines, which appends to DirectionList, computes a best view over the lines and
 * raises AirwaysBestViewChanged for the map control. Setting either waypoint recomputes
 * CommonAirways.
 */
namespace NavDatabaseViewer
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows;
    using System.Windows.Media;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.NavigationDatabase.Route;
    using Telerik.Windows.Controls.Map;
    using System.Windows.Controls;

    public class AirwaysViewModel : NavDataViewModelBase
    {
        /// <summary>
        /// Repository supplying airways, waypoints and the airway names listed for a point.
        /// </summary>
        private NavigationRepository m_NAVRepo;
        private ObservableCollection<EAirway> m_Airways;
        private ObservableCollection<EAirwaySegment> m_AirwaySegments;
        private EAirway m_SelectedAirway;
        private List<IPoint> m_AllPoints;
        private IPoint m_SelectedFirstNavaid;
        private IPoint m_SelectedSecondNavaid;
        private ObservableCollection<EAirway> m_CommonAirways;
        private ObservableCollection<EAirwaySegment> m_CommonAirwaySegments;
        private EAirway m_SelectedCommonAirway;
        /// <summary>
        /// Map content for the selected airway: for each segment, two labels and one polyline.
        /// </summary>
        private IEnumerable<FrameworkElement> m_AirwayLines;
        /// <summary>
        /// One link per directed segment, pointing in its flight direction; cleared and refilled on
        /// every airway change.
        /// </summary>
        private ObservableCollection<TransmissionLink> m_DirectionList;

        public AirwaysViewModel(NavDatabasesViewModel parent, NavigationRepository navRepo) : base(parent)
        {
            this.AirwayLines = new ObservableCollection<FrameworkElement>();
            this.DirectionList = new ObservableCollection<TransmissionLink>();
            this.m_NAVRepo = navRepo;
            // Filled once from the repository; later selections never replace it.
            this.Airways = new ObservableCollection<EAirway>(this.m_NAVRepo.Airways);
            this.AllPoints = this.m_NAVRepo.GetAllWaypoints(true);
        }

        /// <summary>
        /// Raised after every airway selection change, including when the common airway is cleared
        /// to null.
        /// </summary>
        public event EventHandler<BestViewEventArgs> AirwaysBestViewChanged;

        public ObservableCollection<EAirway> Airways
        {
            get
            {
                return this.m_Airways;
            }

            set
            {
                if (this.Airways != value)
                {
                    this.m_Airways = value;
                    this.RaisePropertyChanged(() => this.Airways);
                }
            }
        }

        public ObservableCollection<EAirwaySegment> AirwaySegments
        {
            get
            {
                return this.m_AirwaySegments;
            }

            set
            {
                this.m_AirwaySegments = value;
                this.RaisePropertyChanged(() => this.AirwaySegments);
            }
        }

        public EAirway SelectedAirway
        {
            get
            {
                return this.m_SelectedAirway;
            }

            set
            {
                // A null value is ignored, so this selection is never cleared, and setting the
                // same airway again does nothing.
                if (value != null && this.SelectedAirway != value)
                {
                    // Bindings first see an empty segment list while SelectedAirway changes, and
                    // only afterwards the new airway's segments.
                    this.AirwaySegments = new ObservableCollection<EAirwaySegment>();
                    this.m_SelectedAirway = value;
                    this.RaisePropertyChanged(() => this.SelectedAirway);
                    this.AirwaySegments = new ObservableCollection<EAirwaySegment>(this.SelectedAirway.Segments);
                    this.AfterSelectedAirwayChanged(this.SelectedAirway);
                }
            }
        }

        public List<IPoint> AllPoints
        {
            get
            {
                return this.m_AllPoints;
            }

            set
            {
                this.m_AllPoints = value;
                this.RaisePropertyChanged("AllPoints");
            }
        }

        public IPoint SelectedFirstNavaid
        {
            get
            {
                return this.m_SelectedFirstNavaid;
            }

            set
            {
                // No equality check: every assignment raises both notifications and recomputes the
                // common airways.
                this.m_SelectedFirstNavaid = value;
                this.RaisePropertyChanged("SelectedFirstNavaid");
                this.RaisePropertyChanged(() => this.SelectedFirstNavaidAirways);
                this.UpdateCommonAirwaysSource();
            }
        }

        public string SelectedFirstNavaidAirways
        {
            get
            {
                // Computed on each read from the repository; empty while no waypoint is chosen.
                return this.GetWaypointAirways(this.SelectedFirstNavaid);
            }
        }

        public IPoint SelectedSecondNavaid
        {
            get
            {
                return this.m_SelectedSecondNavaid;
            }

            set
            {
                this.m_SelectedSecondNavaid = value;
                this.RaisePropertyChanged("SelectedSecondNavaid");
                this.RaisePropertyChanged(() => this.SelectedSecondNavaidAirways);
                this.UpdateCommonAirwaysSource();
            }
        }

        public string SelectedSecondNavaidAirways
        {
            get
            {
                return this.GetWaypointAirways(this.SelectedSecondNavaid);
            }
        }

        public ObservableCollection<EAirway> CommonAirways
        {
            get
            {
                return this.m_CommonAirways;
            }

            set
            {
                if (this.CommonAirways != value)
                {
                    this.m_CommonAirways = value;
                    this.RaisePropertyChanged(() => this.CommonAirways);
                }
            }
        }

        public ObservableCollection<EAirwaySegment> CommonAirwaySegments
        {
            get
            {
                return this.m_CommonAirwaySegments;
            }

            set
            {
                this.m_CommonAirwaySegments = value;
                this.RaisePropertyChanged(() => this.CommonAirwaySegments);
            }
        }

        public EAirway SelectedCommonAirway
        {
            get
            {
                return this.m_SelectedCommonAirway;
            }

            set
            {
                // Unlike SelectedAirway, null is accepted here: the segment list stays empty and
                // AfterSelectedAirwayChanged(null) empties the map lines.
                if (this.SelectedCommonAirway != value)
                {
                    this.CommonAirwaySegments = new ObservableCollection<EAirwaySegment>();
                    this.m_SelectedCommonAirway = value;
                    this.RaisePropertyChanged(() => this.SelectedCommonAirway);
                    if (this.SelectedCommonAirway != null)
                    {
                        this.CommonAirwaySegments = new ObservableCollection<EAirwaySegment>(this.SelectedCommonAirway.Segments);
                    }

                    this.AfterSelectedAirwayChanged(this.SelectedCommonAirway);
                }
            }
        }

        public IEnumerable<FrameworkElement> AirwayLines
        {
            get
            {
                return this.m_AirwayLines;
            }

            set
            {
                if (this.AirwayLines != value)
                {
                    this.m_AirwayLines = value;
                    this.RaisePropertyChanged(() => this.AirwayLines);
                }
            }
        }

        public ObservableCollection<TransmissionLink> DirectionList
        {
            get
            {
                return this.m_DirectionList;
            }

            set
            {
                if (this.DirectionList != value)
                {
                    this.m_DirectionList = value;
                    this.RaisePropertyChanged(() => this.DirectionList);
                }
            }
        }

        private void RaiseAirwaysBestViewChanged(LocationRect bestView)
        {
            // Copying the handler to a local means an unsubscribe between the null check and the
            // call cannot lead to invoking null.
            var handler = this.AirwaysBestViewChanged;
            var _args = new BestViewEventArgs { BestView = bestView };
            if (handler != null)
            {
                handler(this, _args);
            }
        }

        private string GetWaypointAirways(IPoint selectedNavaid)
        {
            if (selectedNavaid == null)
            {
                return string.Empty;
            }

            return this.m_NAVRepo.GetAirwaysFromPointId(selectedNavaid.PointId);
        }

        /// <summary>
        /// Always assigns a new collection instance, so the CommonAirways setter's inequality check
        /// passes and the UI is notified every time.
        /// </summary>
        private void UpdateCommonAirwaysSource()
        {
            this.CommonAirways = new ObservableCollection<EAirway>(this.GetCommonAirways(this.SelectedFirstNavaid, this.SelectedSecondNavaid));
        }

        private List<EAirway> GetCommonAirways(IPoint selectedFirstNavaid, IPoint selectedSecondNavaid)
        {
            var _commonAirways = new List<EAirway>();
            // If either waypoint is missing the result is empty, so clearing one waypoint also
            // empties CommonAirways.
            if (selectedFirstNavaid == null || selectedSecondNavaid == null)
            {
                return _commonAirways;
            }

            // Scans every repository airway and keeps, in repository order, those for which
            // DoesAirwayCrossBothWaypoints returns true.
            _commonAirways =
                this.m_NAVRepo.Airways.Where(a => a.DoesAirwayCrossBothWaypoints(selectedFirstNavaid, selectedSecondNavaid)).ToList();
            return _commonAirways;
        }

        private void AfterSelectedAirwayChanged(EAirway airway)
        {
            // The clear must come before UpdateAirwayLines, which appends to DirectionList;
            // otherwise links from earlier airways would pile up.
            this.DirectionList.Clear();
            this.AirwayLines = new List<FrameworkElement>();
            if (airway != null)
            {
                this.AirwayLines = this.UpdateAirwayLines(airway);
            }
            // The best view is taken over whatever AirwayLines now holds, so for a null airway it
            // covers an empty set and is still raised.
            var _bestview = this.GetBestView(new Size(0.01, 0.01), this.AirwayLines);
            this.RaiseAirwaysBestViewChanged(_bestview);
        }

        private IEnumerable<FrameworkElement> UpdateAirwayLines(EAirway airway)
        {
            var _lines = new List<FrameworkElement>();
            if (airway != null)
            {
                // Each segment adds, in order, a label at its From point, a label at its To point,
                // then the polyline; for example, segments A-B and B-C give six elements, with B
                // labelled twice.
                foreach (var _seg in airway.Segments)
                {
                    var _aiwayLine = new MapPolyline
                    {
                        FlowDirection = FlowDirection.LeftToRight,
                        Points = new LocationCollection()
                    };
                    _aiwayLine.StrokeThickness = 1;
                    _aiwayLine.Stroke = new SolidColorBrush(Colors.Blue);
                    // Map locations are built from the segment endpoints' latitude and longitude.
                    var _fromPoint = new Location { Longitude = _seg.From.Position.Longitude, Latitude = _seg.From.Position.Latitude };
                    _aiwayLine.Points.Add(_fromPoint);
                    var _fromText = new TextBlock() { Text = _seg.From.Identifier };
                    MapLayer.SetLocation(_fromText, _fromPoint);
                    _lines.Add(_fromText);
                    var _toPoint = new Location { Longitude = _seg.To.Position.Longitude, Latitude = _seg.To.Position.Latitude };
                    _aiwayLine.Points.Add(_toPoint);
                    var _toText = new TextBlock() { Text = _seg.To.Identifier };
                    MapLayer.SetLocation(_toText, _toPoint);
                    _lines.Add(_toText);
                    // Reverse adds a link from To to From, Normal from From to To; any other
                    // direction value adds no link.
                    if (_seg.Direction == EAirwaySegment.DirectionType.Reverse)
                    {
                        this.DirectionList.Add(new TransmissionLink(_toPoint, _fromPoint));
                    }

                    if (_seg.Direction == EAirwaySegment.DirectionType.Normal)
                    {
                        this.DirectionList.Add(new TransmissionLink(_fromPoint, _toPoint));
                    }

                    _lines.Add(_aiwayLine);
                }
            }
            return _lines;
        }
    }
}
