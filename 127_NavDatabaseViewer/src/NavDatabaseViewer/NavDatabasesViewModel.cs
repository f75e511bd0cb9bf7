/*
 * Presents the installed navigation data cycles and, for the selected cycle, builds child view
 * models for navaids, airports and airways from that cycle's navigation repository. Construction
 * loads every installed cycle into NavCycles and then selects the most recent valid one for the
 * current UTC time. Each assignment to SelectedNavCycle runs Import, which fetches the repository
 * for the cycle's data set and replaces all three child view models. Each child gets this view
 * model as parent and the shared repository. Import failures are shown in a message box rather
 * than thrown, and CanUserEditData checks the associated user's generic editor right.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.UserRights;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.NavCycleSelector;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using ASConfiguration;
using SelnoTix.NavigationDatabase.Route;

namespace NavDatabaseViewer
{
    public class NavDatabasesViewModel : ASMainViewModelBase
    {

        /// <summary>
        /// Backing field for SelectedNavCycle; holds whatever item was last assigned, including
        /// null.
        /// </summary>
        private NAVCycleViewItem m_SelectedNavCycle;
        /// <summary>
        /// Repository of the selected cycle, passed by reference to all three child view models
        /// built in Import.
        /// </summary>
        private SelnoTix.NavigationDatabase.Route.NavigationRepository m_NAVRepo;

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="NavDatabasesViewModel" /> class.
        /// </summary>
        /// <param name="module">The module.</param>
        public NavDatabasesViewModel(IModule module)
            : base(module)
        {
            // Selecting the initial cycle inside this call triggers Import, so the child view
            // models are already populated when construction returns unless Import failed.
            InitializeNAVCycles();
        }

        private void InitializeNAVCycles()
        {
            INAVDataSets cycleRepository = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
            List<NAVCycleViewItem> allCycles = new List<NAVCycleViewItem>();
            // Wraps each installed data set in a view item, in the order the repository returns
            // them.
            foreach (var item in cycleRepository.GetAllNAVDataSets().ToList())
            {
                allCycles.Add(new NAVCycleViewItem(item));
            }
            NavCycles = new ObservableCollection<NAVCycleViewItem>(allCycles);
            // A fresh view item is created for the selection, so it is a different object from the
            // matching entry in NavCycles.
            SelectedNavCycle = new NAVCycleViewItem(cycleRepository.GetMostRecentValidNAVDataSet(DateTime.UtcNow, false));
        }
        #endregion

        #region Public Properties
        /// Get the NAV Cycles
        public Lazy<ObservableCollection<NAVCycleViewItem>> LazyNavCycles
        {
            get
            {
                // Each read of this property creates a new Lazy; the wrapped factory reads
                // NavCycles when Value is first requested, not when the Lazy is built.
                return new Lazy<ObservableCollection<NAVCycleViewItem>>(() =>
                {
                    return NavCycles;
                });
            }
        }

        public ObservableCollection<NAVCycleViewItem> NavCycles
        {
            get;
            private set;
        }

        public NAVCycleViewItem SelectedNavCycle
        {
            get
            {
                return m_SelectedNavCycle;
            }
            set
            {
                // No equality check: assigning the same cycle again still raises every
                // notification and rebuilds all child view models through Import.
                m_SelectedNavCycle = value;
                this.RaisePropertyChanged("SelectedNavCycle");
                // The three text properties are derived from the selection, so they are refreshed
                // here; each returns an empty string while the selection is null.
                RaisePropertyChanged(() => SelectedNavCycleValidFrom);
                RaisePropertyChanged(() => SelectedNavCycleValidTo);
                RaisePropertyChanged(() => SelectedNavCycleCreated);
                Import();
            }
        }

        public String SelectedNavCycleValidFrom
        {
            get
            {
                if (SelectedNavCycle == null)
                {
                    return "";
                }
                return SelectedNavCycle.ValidFrom;
            }
        }

        public String SelectedNavCycleValidTo
        {
            get
            {
                if (SelectedNavCycle == null)
                {
                    return "";
                }
                return SelectedNavCycle.ValidTo;
            }
        }

        public String SelectedNavCycleCreated
        {
            get
            {
                if (SelectedNavCycle == null)
                {
                    return "";
                }
                return SelectedNavCycle.Created;
            }
        }

        public string Title { get; set; }
        #endregion

        private void Import()
        {
            try
            {
                // If SelectedNavCycle is null this dereference throws, the catch shows the message
                // box, and the previous child view models stay as they were.
                SelnoTix.NavigationDatabase.Route.NavigationManager mgr = NavigationDataManagerAccessor.Instance(SelectedNavCycle.DataSet);
                m_NAVRepo = mgr.Repository;
                // Each child is cleared before being replaced, so bindings receive one
                // notification for null and another for the new instance.
                NavaidsViewModel = null;
                NavaidsViewModel = new NavaidsViewModel(this, m_NAVRepo);
                AirportsViewModel = null;
                AirportsViewModel = new AirportsViewModel(this, m_NAVRepo);
                AirwaysViewModel = null;
                AirwaysViewModel = new AirwaysViewModel(this, m_NAVRepo);

            }
            catch (System.Exception e)
            {
                MessageBox.Show("An error occurred while importing data. " + e.ToString());
            }
        }
        private NavaidsViewModel m_NavaidsViewModel;
        private AirportsViewModel m_AirportsViewModel;
        private AirwaysViewModel m_AirwaysViewModel;

        public NavaidsViewModel NavaidsViewModel
        {
            get
            {
                return m_NavaidsViewModel;
            }
            set
            {
                m_NavaidsViewModel = value;
                RaisePropertyChanged("NavaidsViewModel");
            }
        }

        public AirportsViewModel AirportsViewModel
        {
            get
            {
                return m_AirportsViewModel;
            }
            set
            {
                m_AirportsViewModel = value;
                RaisePropertyChanged("AirportsViewModel");
            }
        }

        public AirwaysViewModel AirwaysViewModel
        {
            get
            {
                return m_AirwaysViewModel;
            }
            set
            {
                m_AirwaysViewModel = value;
                RaisePropertyChanged("AirwaysViewModel");
            }
        }

        /// <summary>
        /// Returns false when no user is associated; otherwise asks the user rights manager whether
        /// the user's name and password grant the generic editor right.
        /// </summary>
        public bool CanUserEditData()
        {
            if (AssociatedUser == null)
            {
                return false;
            }
            return MUserRightsManager.Instance.IsRight(AssociatedUser.UserName.UserName,
                AssociatedUser.Password, EUserRightType.GenericEditor);
        }
    }
}
