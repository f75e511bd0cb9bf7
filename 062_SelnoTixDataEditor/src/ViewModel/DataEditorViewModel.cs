/*
 * Main view model that builds one editor item per visible CSV file and tracks which one is
 * selected. The constructor reads the feature settings for the associated user and allows editing
 * when the user holds the UR_CHG_BASE_DATA right; each item is editable only when that right and
 * the per-file setting both allow it. Switching items is refused while the current item has
 * unsaved changes, and closing warns when any item is dirty.
 */
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Domain.Configurations.UserRights;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASIoUtility;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ConfigurationUtilities;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.DataEditor.ViewModel
{
    public class DataEditorViewModel : ASMainViewModelBase, IShouldWarnUserBeforeClosingViewModel
    {
        private ObservableCollection<DataEditorItemViewModel> _dataEditorItems;
        private DataEditorItemViewModel _selectedDataEditorItem;

        public DataEditorViewModel(IModule module) : base(module)
        {
            FeatureSettings = ConfigurationHelper.GetConfiguration(AssociatedUser).Features;
            CsvReader = new CsvFileReader(AssociatedUser, FeatureSettings);
            if (MUserRightsManager.Instance.IsRight(AssociatedUser.UserNameString, AssociatedUser.Password, EUserRightType.UR_CHG_BASE_DATA))
            {
                AllowEdit = true;
            }
        }

        public ObservableCollection<DataEditorItemViewModel> DataEditorItems
        {
            // Built on first access, so the CSV file list is read once and later file changes are
            // not picked up.
            get { return _dataEditorItems ?? (_dataEditorItems = new ObservableCollection<DataEditorItemViewModel>(CreateDataEditorItems())); }
        }

        public DataEditorItemViewModel SelectedDataEditorItem
        {
            get => _selectedDataEditorItem;
            set
            {
                // Leaving a dirty item is blocked: the new value is dropped, an unsaved changes
                // message is set on the current item and no change is raised. Otherwise the new
                // item is stored and announced, and its data is loaded.
                if (SelectedDataEditorItem != null && SelectedDataEditorItem.IsDirty)
                {
                    SelectedDataEditorItem.ErrorMessage = Strings.DataEditor_UnsavedChangesMessage;
                    return;
                }

                _selectedDataEditorItem = value;
                RaisePropertyChanged(nameof(SelectedDataEditorItem));
                InitializeSelectedTab();
            }
        }

        private void InitializeSelectedTab()
        {
            SelectedDataEditorItem?.LoadData();
        }

        private CsvFileReader CsvReader { get; }

        private FeaturesSettings FeatureSettings { get; }

        private List<DataEditorItemViewModel> CreateDataEditorItems()
        {
            var result = new List<DataEditorItemViewModel>();
            // Files that the feature settings hide never get an item.
            var files = CsvReader.GetAllCsvFileNames().Where(f => FeatureSettings.IsDataEditorCsvVisible(f.FileName));
            foreach (var file in files)
            {
                result.Add(CreateDataEditorItem(file));
            }
            return result;
        }

        bool AllowEdit { get; }
        private DataEditorItemViewModel CreateDataEditorItem(ASFileName fileName)
        {
            bool isEditable = AllowEdit && FeatureSettings.IsDataEditorCsvEditable(fileName.FileName);
            return new BasicDataEditorItemViewModel(new DataEditorItemSpecification(AssociatedUser, fileName, isEditable, FeatureSettings));
        }

        /// <summary>
        /// Reading DataEditorItems here builds the items if they do not exist yet, so the empty
        /// check covers the case of no visible files.
        /// </summary>
        public bool ShouldWarnUserBeforeClosing()
        {
            if (DataEditorItems == null || !DataEditorItems.Any())
            {
                return false;
            }

            return DataEditorItems.Any(d => d.IsDirty);
        }
    }
}
