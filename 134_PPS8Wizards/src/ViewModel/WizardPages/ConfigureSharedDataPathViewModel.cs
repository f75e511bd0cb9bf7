/*
 * Backs a wizard page where the user picks a shared data folder and sees the accounts found in it.
 * Every path change goes through the SharedDataPath setter, whether it comes from the registered
 * folder read in the constructor or from the browse dialog. That setter checks the folder, sets
 * AllowNext, passes a valid folder to the shared UserAccountContext and rebuilds Accounts.
 * HasAccounts and IsNoAccountsFound both read AllowNext, so they only mean something once the
 * setter has run.
 */
using SelnoTix.Domain.Users;
using SelnoTix.Utility.ASIoUtility;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Security.Principal;
using System.Windows;
using System.Windows.Forms;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class ConfigureSharedDataPathViewModel : WizardPageViewModelBase
    {
        private string sharedDataPath;
        private string pathTextBoxName;
        private string browseButtonContent;
        private string autoImportContent;
        private string pageDescription;
        /// <summary>
        /// Raw result of the last account listing; the public HasAccounts and IsNoAccountsFound
        /// combine it with AllowNext.
        /// </summary>
        private bool hasAccounts;

        private RelayCommand browseSharedDataPathCommand;
        private ObservableCollection<GridViewAccItem> accounts;
        
        public ConfigureSharedDataPathViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;

            browseSharedDataPathCommand = new RelayCommand(ShowOpenFileDialog);

            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";
            AllowNext = false;
            // A failed lookup of the registered folder or its accounts is swallowed, leaving
            // Next disabled.
            try
            {
                var path = UserAccountContext.Instance.GetRegisteredSharedFolder();
                // Assigning the property rather than the field runs the folder check and the
                // account listing for the registered folder, and any exception from either is
                // caught below.
                SharedDataPath = path;
            }
            catch (Exception)
            {
                AllowNext = false;
                HasAccounts = false;
            }
        }

        /// <summary>
        /// True only when the folder is valid and at least one account was listed. The setter also
        /// notifies IsNoAccountsFound because it reads the same field.
        /// </summary>
        public bool HasAccounts
        {
            get
            {
                return hasAccounts && AllowNext;
            }
            set
            {
                hasAccounts = value;
                RaisePropertyChanged(() => HasAccounts);
                RaisePropertyChanged(() => IsNoAccountsFound);
            }
        }

        /// <summary>
        /// Example: a valid folder with zero accounts gives AllowNext true and hasAccounts false,
        /// so this is true and HasAccounts is false. An invalid folder makes both false. This
        /// property has no setter and is refreshed only by the HasAccounts notification.
        /// </summary>
        public bool IsNoAccountsFound { get { return !hasAccounts && AllowNext; } }

        public ObservableCollection<GridViewAccItem> Accounts
        { 
            get { return accounts; }
            set
            {
                accounts = value;
                RaisePropertyChanged(() => Accounts);
            }
        }

        public string PageDescription
        {
            get { return pageDescription; }
            set
            {
                pageDescription = value;
                RaisePropertyChanged(() => PageDescription);
            }
        }

        public string SharedDataPath
        {
            get { return sharedDataPath; }
            set
            {
                sharedDataPath = value;
                RaisePropertyChanged(() => SharedDataPath);

                var dir = new ASDirectory(sharedDataPath);
                // A path counts only if it is non-blank, well formed and existing. AllowNext is
                // set before HasAccounts below, so their notifications read the new value.
                AllowNext = !string.IsNullOrWhiteSpace(value) && dir.IsWellFormed && dir.Exists;

                if (!string.IsNullOrWhiteSpace(value) && dir.IsWellFormed && dir.Exists)
                {
                    // The context receives the folder before the accounts are listed, and only
                    // when the folder is valid. An invalid path leaves the context's earlier
                    // folder in place.
                    UserAccountContext.Instance.SharedDataFolder = value;
                    Accounts = CreateGridViewItems();
                    HasAccounts = Accounts != null && Accounts.Count > 0;
                }
                else
                {
                    // Clearing the list stops the grid from showing the accounts of an earlier
                    // valid folder.
                    Accounts = null;
                    HasAccounts = false;
                }
            }
        }

        public string PathTextBoxName
        {
            get { return pathTextBoxName; }
            set
            {
                pathTextBoxName = value;
                RaisePropertyChanged(() => PathTextBoxName);
            }
        }

        public string BrowseButtonContent
        {
            get { return browseButtonContent; }
            set
            {
                browseButtonContent = value;
                RaisePropertyChanged(() => BrowseButtonContent);
            }
        }

        public string AutoImportContent
        {
            get { return autoImportContent; }
            set
            {
                autoImportContent = value;
                RaisePropertyChanged(() => AutoImportContent);
            }
        }

        public RelayCommand BrowseSharedDataPathCommand { get { return browseSharedDataPathCommand; } }

        private void ShowOpenFileDialog()
        {
            using (var dialog = new FolderBrowserDialog())
            {
                // The dialog opens at the current path; a cancel or a blank selection leaves
                // SharedDataPath unchanged.
                dialog.SelectedPath = SharedDataPath;
                var result = dialog.ShowDialog();

                if (!string.IsNullOrWhiteSpace(dialog.SelectedPath) && result == System.Windows.Forms.DialogResult.OK)
                {

                    SharedDataPath = dialog.SelectedPath;
                }
            }
        }

        private ObservableCollection<GridViewAccItem> CreateGridViewItems()
        {
            ObservableCollection<GridViewAccItem> collection = new ObservableCollection<GridViewAccItem>();

            // Two lookups over the same folder that differ only in the boolean flag. Each entry of
            // the first becomes one grid row.
            var readables = UserAccountContext.Instance.GetInstalledAccounts(sharedDataPath, true);
            var accCurrentUser = UserAccountContext.Instance.GetInstalledAccounts(sharedDataPath, false);

            foreach (var acc in readables)
            {
                // An account is flagged IsUnregistered when the second lookup holds an entry with
                // the same ICAO_ID. SingleOrDefault throws if that lookup holds two entries with
                // one ICAO_ID.
                var unregistered = accCurrentUser.SingleOrDefault(e => e.ICAO_ID == acc.ICAO_ID);
                if (unregistered != null && unregistered.ICAO_ID == acc.ICAO_ID)
                {
                    collection.Add(new GridViewAccItem(acc, isUnregistered:true));
                }
                else
                {
                    collection.Add(new GridViewAccItem(acc, isUnregistered:false));
                }
            }

            return collection;
        }

        public override void Activate()
        {
        }
    }

    /// <summary>
    /// Flat grid row that copies three fields from an EAccount at construction, plus the flag
    /// computed by CreateGridViewItems.
    /// </summary>
    public class GridViewAccItem
    {
        public string ICAO_ID { get; set; }
        public string Name { get; set; }
        public bool EnableAlternateFilingAccount { get; set; }
        public bool IsUnregistered { get; set; }

        public GridViewAccItem(EAccount account, bool isUnregistered)
        {
            ICAO_ID = account.ICAO_ID;
            Name = account.Name;
            EnableAlternateFilingAccount = account.EnableAlternateFilingAccount;
            IsUnregistered = isUnregistered;
        }
    }
}
