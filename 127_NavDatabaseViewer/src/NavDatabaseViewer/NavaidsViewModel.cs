/*
 * Turns one navigation repository into bindable collections of waypoints, NDB and VHF navaids and
 * terminal points, and shows the selected navaid on a map. ImportNavaids builds all the
 * collections at once and runs again whenever ShouldNavaidsIncludeTerminalPoints is set. With that
 * flag on, terminal waypoints and navaids are appended into the same lists as their en-route
 * counterparts. Selecting a navaid adds a pin and a label to NavaidPoints, which keeps growing
 * until ClearNavaidsMapCommand empties it. Both selecting and clearing raise NavaidBestViewChanged
 * with a view rectangle computed from the current points.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASGeometry.Coordinates;
using GalaSoft.MvvmLight.Command;
using ASConfiguration;
using SelnoTix.NavigationDatabase.Route;
using NavigationDatabaseEditor.ViewModel.Navaids;
using Telerik.Windows.Controls.Map;
using Location = Telerik.Windows.Controls.Map.Location;
using MessageBox = System.Windows.MessageBox;

namespace NavDatabaseViewer
{
    public class NavaidsViewModel : NavDataViewModelBase
    {
        #region Fields
        /// <summary>
        /// Repository supplied by the parent; every import reads from it, and GetNavaid looks up
        /// terminal entries in it.
        /// </summary>
        private NavigationRepository m_NAVRepo;
        private ObservableCollection<NavaidViewItemBaseClass> m_Navaids;
        private ObservableCollection<NdbNavaidViewItem> m_NDBNavaids;
        private ObservableCollection<VhfNavaidViewItem> m_VHFNavaids;
        private ObservableCollection<WaypointViewItem> m_Waypoints;
        private ObservableCollection<TerminalPointViewItem> m_TerminalPoints;
        private NavaidViewItemBaseClass m_SelectedNavaid;
        /// <summary>
        /// Starts false, so the first import, run from the constructor, lists en-route entries
        /// only.
        /// </summary>
        private bool m_ShouldNavaidsIncludeTerminalPoints = false;
        #endregion

        #region Constructors

        public NavaidsViewModel(NavDatabasesViewModel parent, NavigationRepository navRepo)
            : base(parent)
        {
            m_NAVRepo = navRepo;
            // Created before ImportNavaids so the map collection exists before any navaid is
            // selected.
            NavaidPoints = new ObservableCollection<FrameworkElement>();
            ImportNavaids();
        }
        #endregion

        #region Private Methods
        private void ImportNavaids()
        {
            List<NavaidViewItemBaseClass> navaids = new List<NavaidViewItemBaseClass>();

            var waypoints = m_NAVRepo.Waypoints.Values.ToList();
            var waypointViewItems = GetWaypointViewItems(waypoints);
            // With the flag on, terminal waypoints are marked IsTerminalPoint and appended to the
            // same list, so they appear both in Navaids and in Waypoints.
            if (ShouldNavaidsIncludeTerminalPoints)
            {
                waypointViewItems.AddRange(GetWaypointViewItems(m_NAVRepo.TerminalWaypoints.Values.ToList(),
                    true));
            }
            navaids.AddRange(waypointViewItems);

            var ndbNavaids = m_NAVRepo.NDBNavaids.Values.ToList();
            var ndbNavaidViewItems = GetViewItems(ndbNavaids);
            if (ShouldNavaidsIncludeTerminalPoints)
            {
                ndbNavaidViewItems.AddRange(GetViewItems(
                    m_NAVRepo.TerminalNDBNavaids.Values.ToList(), true));
            }
            navaids.AddRange(ndbNavaidViewItems);

            var vhfNavaids = m_NAVRepo.VHFNavaids.Values.ToList();
            var vhfNavaidViewItems = GetViewItems(vhfNavaids);
            if (ShouldNavaidsIncludeTerminalPoints)
            {
                vhfNavaidViewItems.AddRange(GetViewItems(
                    m_NAVRepo.TerminalVHFNavaids.Values.ToList(), true));
            }
            navaids.AddRange(vhfNavaidViewItems);

            // Every collection is a new instance, so the reference checks in the setters pass and
            // each property raises its change notification on every reload.
            Navaids = new ObservableCollection<NavaidViewItemBaseClass>(navaids);
            Waypoints = new ObservableCollection<WaypointViewItem>(waypointViewItems);
            VHFNavaids = new ObservableCollection<VhfNavaidViewItem>(vhfNavaidViewItems);
            NDBNavaids = new ObservableCollection<NdbNavaidViewItem>(ndbNavaidViewItems);
            // Terminal points are built on every import, whatever the value of
            // ShouldNavaidsIncludeTerminalPoints.
            TerminalPoints = new ObservableCollection<TerminalPointViewItem>(GetViewItems(m_NAVRepo.TerminalPoints.ToList()));
        }

        /// <summary>
        /// A null input yields an empty list rather than an exception; isTerminalWaypoint is copied
        /// onto every item.
        /// </summary>
        private List<WaypointViewItem> GetWaypointViewItems(List<EWaypoint> waypoints, bool isTerminalWaypoint = false)
        {
            List<WaypointViewItem> results = new List<WaypointViewItem>();
            if (waypoints == null)
            {
                return results;
            }
            foreach (var waypoint in waypoints)
            {
                results.Add(new WaypointViewItem(waypoint) { IsTerminalPoint = isTerminalWaypoint });
            }

            return results;
        }

        /// <summary>
        /// Same pattern as the waypoint helper: null gives an empty list, and the flag marks each
        /// VHF item as terminal or not.
        /// </summary>
        private List<VhfNavaidViewItem> GetViewItems(List<EVHFNavaid> vhfNavaids, bool isTerminalWaypoint = false)
        {
            var results = new List<VhfNavaidViewItem>();
            if (vhfNavaids == null)
            {
                return results;
            }
            foreach (var vhfNavaid in vhfNavaids)
            {
                results.Add(new VhfNavaidViewItem(vhfNavaid) { IsTerminalPoint = isTerminalWaypoint });
            }

            return results;
        }

        /// <summary>
        /// NDB counterpart of the VHF overload, with the same null and flag handling.
        /// </summary>
        private List<NdbNavaidViewItem> GetViewItems(List<ENDBNavaid> ndbNavaids, bool isTerminalWaypoint = false)
        {
            var results = new List<NdbNavaidViewItem>();
            if (ndbNavaids == null)
            {
                return results;
            }
            foreach (var onenav in ndbNavaids)
            {
                results.Add(new NdbNavaidViewItem(onenav) { IsTerminalPoint = isTerminalWaypoint });
            }

            return results;
        }

        /// <summary>
        /// Pairs each terminal point with the terminal navaid or waypoint whose key equals its
        /// PointId, or with null when none matches.
        /// </summary>
        private List<TerminalPointViewItem> GetViewItems(List<ETerminalPoint> terminalPoints)
        {
            var results = new List<TerminalPointViewItem>();
            if (terminalPoints == null)
            {
                return results;
            }
            foreach (var onenav in terminalPoints)
            {
                results.Add(new TerminalPointViewItem(onenav) {Navaid = GetNavaid(onenav.PointId)});
            }

            return results;
        }

        /// <summary>
        /// Checks terminal NDBs first, then terminal VHF navaids, then terminal waypoints, and
        /// returns the first hit. An id present in more than one dictionary resolves to the NDB,
        /// and an id found in none returns null.
        /// </summary>
        private SelnoTix.NavigationDatabase.Interfaces.IPoint GetNavaid(int navaidId)
        {
            if (m_NAVRepo.TerminalNDBNavaids.ContainsKey(navaidId))
            {
                return m_NAVRepo.TerminalNDBNavaids[navaidId];
            }
            if (m_NAVRepo.TerminalVHFNavaids.ContainsKey(navaidId))
            {
                return m_NAVRepo.TerminalVHFNavaids[navaidId];
            }
            if (m_NAVRepo.TerminalWaypoints.ContainsKey(navaidId))
            {
                return m_NAVRepo.TerminalWaypoints[navaidId];
            }
            return null;
        }
        #endregion

        #region Public Properties
        public ObservableCollection<NavaidViewItemBaseClass> Navaids
        {
            get
            {
                return m_Navaids;
            }
            set
            {
                // Reference comparison: only a different collection instance raises the
                // notification; changes inside the same collection do not.
                if (Navaids != value)
                {
                    m_Navaids = value;
                    RaisePropertyChanged(() => Navaids);
                }
            }
        }

        public ObservableCollection<NdbNavaidViewItem> NDBNavaids
        {
            get
            {
                return m_NDBNavaids;
            }
            set
            {
                if (NDBNavaids != value)
                {
                    m_NDBNavaids = value;
                    RaisePropertyChanged(() => NDBNavaids);
                }
            }
        }
        public ObservableCollection<VhfNavaidViewItem> VHFNavaids
        {
            get
            {
                return m_VHFNavaids;
            }
            set
            {
                if (VHFNavaids != value)
                {
                    m_VHFNavaids = value;
                    RaisePropertyChanged(() => VHFNavaids);
                }
            }
        }
        public ObservableCollection<WaypointViewItem> Waypoints
        {
            get
            {
                return m_Waypoints;
            }
            set
            {
                if (Waypoints != value)
                {
                    m_Waypoints = value;
                    RaisePropertyChanged(() => Waypoints);
                }
            }
        }
        public ObservableCollection<TerminalPointViewItem> TerminalPoints
        {
            get
            {
                return m_TerminalPoints;
            }
            set
            {
                if (TerminalPoints != value)
                {
                    m_TerminalPoints = value;
                    RaisePropertyChanged(() => TerminalPoints);
                }
            }
        }

        public NavaidViewItemBaseClass SelectedNavaid
        {
            get
            {
                return m_SelectedNavaid;
            }
            set
            {
                // Selecting null, or the item already selected, leaves the map untouched.
                if (SelectedNavaid != value)
                {
                    m_SelectedNavaid = value;
                    RaisePropertyChanged(() => SelectedNavaid);
                    if(SelectedNavaid != null)
                    {
                        // Points are added to the existing collection without removing earlier
                        // ones, so each selection adds a pin and a label. For example, three
                        // selections leave six elements until the map is cleared.
                        UpdateNavaidPoints().ToList().ForEach(e => NavaidPoints.Add(e));
                        // The view rectangle is computed over all accumulated points with a 0.2 by
                        // 0.2 size argument and passed to NavaidBestViewChanged subscribers.
                        LocationRect bestView = GetBestView(new Size(0.2, 0.2), NavaidPoints);
                        RaiseNavaidBestViewChanged(bestView);
                    }
                }
            }
        }

        public bool ShouldNavaidsIncludeTerminalPoints
        {
            get
            {
                return m_ShouldNavaidsIncludeTerminalPoints;
            }

            set
            {
                // No equality check: setting the same value again still triggers a full reimport.
                m_ShouldNavaidsIncludeTerminalPoints = value;
                RaisePropertyChanged("ShouldNavaidsIncludeTerminalPoints");
                ReloadNavaids();
            }
        }

        private void ReloadNavaids()
        {
            ImportNavaids();
        }

        IEnumerable<FrameworkElement> UpdateNavaidPoints()
        {
            List<FrameworkElement> results = new List<FrameworkElement>();
            if(SelectedNavaid != null)
            {
                // The map location is copied from the navaid's spherical position as plain
                // longitude and latitude.
                var location = new Location() { Longitude = SelectedNavaid.Position.Longitude, Latitude = SelectedNavaid.Position.Latitude };
                // The pin's image and tooltip come from the underlying navigation point, not from
                // the view item.
                var pin = new MapPinPoint() {ImageSource = GetImageSource(SelectedNavaid.Point), ToolTip = new ToolTip() { Content = GetToolTipText(SelectedNavaid.Point) }};
                MapLayer.SetLocation(pin, location);
                // Scale limits 0 to 5 and base zoom level 10 are set on the pin only; the text
                // label added below gets none of them.
                MapLayer.SetMinScale(pin, 0d);
                MapLayer.SetMaxScale(pin, 5);

                MapLayer.SetBaseZoomLevel(pin, 10);
                results.Add(pin);

                TextBlock text = new TextBlock() { Text = SelectedNavaid.Identifier };
                MapLayer.SetLocation(text, location);
                results.Add(text);

            }
            return results;
        }

        private string GetToolTipText(SelnoTix.NavigationDatabase.Interfaces.IPoint selectedNavaid)
        {
            // Produces for example "ABC (Alpha)", then a frequency line for an NDB or VHF navaid,
            // then the position as formatted by ToDMSString(false). A waypoint gets only the first
            // and last lines.
            string toolTip = $"{selectedNavaid.Identifier} ({selectedNavaid.Name})";
            var ndb = selectedNavaid as ENDBNavaid;
            if (ndb != null)
            {
                toolTip += Environment.NewLine + $"Freq: {ndb.FrequencyValue}";
            }

            var vhf = selectedNavaid as EVHFNavaid;
            if (vhf != null)
            {
                toolTip += Environment.NewLine + $"Freq: {vhf.FrequencyValue}";
            }

            toolTip += Environment.NewLine + FormatPosition(selectedNavaid.Position);
            return toolTip;
        }

        private string FormatPosition(ISphericalCoordinate navaidPosition)
        {
            return navaidPosition.ToDMSString(false);
        }

        /// <summary>
        /// Symbol choice. An NDB gets the NDB symbol. VHF types VORTAC and TACANVOR share one
        /// symbol, VORDME has its own, and every other VHF type falls back to the plain VOR
        /// symbol.
        /// </summary>
        private ImageSource GetImageSource(SelnoTix.NavigationDatabase.Interfaces.IPoint selectedNavaid)
        {
            if (selectedNavaid is ENDBNavaid)
            {
                return BitmapLoader.Instance.LoadImageSource("NDB_Symbol.png", ImageCategory.NavigationAids);
            }

            var vhfNavaid = selectedNavaid as EVHFNavaid;
            if (vhfNavaid != null)
            {
                if (vhfNavaid.Type == EVHFNavaid.VHFType.VORTAC || vhfNavaid.Type == EVHFNavaid.VHFType.TACANVOR)
                {
                    return BitmapLoader.Instance.LoadImageSource("VORTAC_Symbol.png", ImageCategory.NavigationAids);
                }
                if (vhfNavaid.Type == EVHFNavaid.VHFType.VORDME)
                {
                    return BitmapLoader.Instance.LoadImageSource("VOR-DME_Symbol.png", ImageCategory.NavigationAids);
                }
                else
                {
                    return BitmapLoader.Instance.LoadImageSource("VOR_Symbol.png", ImageCategory.NavigationAids);
                }
            }

            // A waypoint whose WaypointType is "W" or whose usage is Mixed gets an RNAV symbol.
            // Any other waypoint, and any point of none of the three types, falls through to the
            // plain waypoint symbol.
            var waypoint = selectedNavaid as EWaypoint;
            if (waypoint != null)
            {
                if (waypoint.WaypointType == "W" || waypoint.UsageType == EWaypoint.WaypointUsageType.Mixed)
                {
                    if (IsCompulsary(waypoint))
                    {
                        return BitmapLoader.Instance.LoadImageSource("RNAV-Waypoint_Symbol_Compulsary.png",
                            ImageCategory.NavigationAids);
                    } else
                    {
                        return BitmapLoader.Instance.LoadImageSource("RNAV-Waypoint_Symbol.png", ImageCategory.NavigationAids);
                    }
                }
            }
            return BitmapLoader.Instance.LoadImageSource("Waypoint_Symbol.png", ImageCategory.NavigationAids);
        }

        private bool IsCompulsary(EWaypoint waypoint)
        {
            return true;
        }
        #endregion

        private ObservableCollection<FrameworkElement> m_NavaidPoints;
        private RelayCommand m_ClearNavaidsMapCommand;

        public ObservableCollection<FrameworkElement> NavaidPoints
        {
            get
            {
                return m_NavaidPoints;
            }
            set
            {
                if (NavaidPoints != value)
                {
                    m_NavaidPoints = value;
                    RaisePropertyChanged(() => NavaidPoints);
                }
            }
        }
        /// <summary>
        /// Raised with the rectangle to show after a selection adds map points or after the map is
        /// cleared.
        /// </summary>
        public event EventHandler<BestViewEventArgs> NavaidBestViewChanged;

        private void RaiseNavaidBestViewChanged(Telerik.Windows.Controls.Map.LocationRect bestView)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a null invocation.
            EventHandler<BestViewEventArgs> handler = NavaidBestViewChanged;
            if (handler != null)
            {
                BestViewEventArgs args = new BestViewEventArgs() { BestView = bestView };
                handler(this, args);
            }
        }

        public RelayCommand ClearNavaidsMapCommand
        {
            get
            {
                // Created on first read and cached, so bindings always receive the same command
                // instance.
                return m_ClearNavaidsMapCommand ?? (m_ClearNavaidsMapCommand = new RelayCommand(
                    ClearNavaidsMap, ClearNavaidsMap_CanExecute));
            }
        }

        private void ClearNavaidsMap()
        {
            // Null-conditional clear; the best view is then computed over the emptied collection
            // with a 0.01 by 0.01 size argument.
            NavaidPoints?.Clear();
            Telerik.Windows.Controls.Map.LocationRect bestView = GetBestView(new Size(0.01, 0.01), NavaidPoints);
            RaiseNavaidBestViewChanged(bestView);
        }

        /// <summary>
        /// Always true, so the clear command is never disabled.
        /// </summary>
        private bool ClearNavaidsMap_CanExecute()
        {
            return true;
        }
    }
}
