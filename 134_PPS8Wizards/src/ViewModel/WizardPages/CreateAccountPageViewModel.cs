/*
 * Builds the list of accounts a wizard will register, by one of three modes: typing a new account,
 * stepping one by one through accounts installed in the shared data folder, or queuing all of them
 * at once. The list itself is not stored here but in the UserAccountContext singleton, which the
 * page reads and writes through AccountsToBeRegistered. The page listens to the context's
 * PropertyChanged and reloads the installed accounts whenever SharedDataFolder is reported as
 * changed. Each command's availability lives in a private Can... property whose setter calls
 * RaiseCanExecuteChanged, and the command methods recompute those flags after every change to the
 * list.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using SelnoTix.Domain.Users;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class CreateAccountPageViewModel : WizardPageViewModelBase
    {
        #region Fields

        /// <summary>
        /// Accounts found installed under the current shared data folder; the whole collection is
        /// replaced each time the folder is reloaded.
        /// </summary>
        private ObservableCollection<EAccount> unregisteredAccounts;
        /// <summary>
        /// The installed account shown in manual import mode; it is the element of
        /// UnregisteredAccounts at selectedAccountIndex, or null when the folder holds none.
        /// </summary>
        private EAccount currentAccount;
        private EAccount selectedAccToBeAdded;

        private ASInterfaces.UserInterfaces.IAccount selectedAltFilingAcc;
        
        private string contentHeader;
        private string pageDescription;
        private string newIcaoId;
        private string newAccName;

        /// <summary>
        /// Folder for which import-all was last re-enabled; compared in Instance_PropertyChanged so
        /// that reloading the same folder keeps the current import-all state.
        /// </summary>
        private string currentSharedFolderPath;

        /// <summary>
        /// Position of CurrentAccount in UnregisteredAccounts; reset to 0 on reload and kept
        /// between 0 and Count - 1 by the next and previous handlers.
        /// </summary>
        private int selectedAccountIndex;

        private bool newAccountSelected;
        private bool manualImportAccSelected;
        private bool autoImportAccSelected;
        private bool isAlternateFilingAccEnabled;


        private RelayCommand nextAccountCommand;
        private RelayCommand prevAccountCommand;
        private RelayCommand addNewAccountCommand;
        private RelayCommand removeAccCommand;
        private RelayCommand addCurrentAccountCommand;
        private RelayCommand importAllAccountsCommand;

        /// <summary>
        /// Backing values for the commands' CanExecute lambdas; change them only through the
        /// matching properties so the bound buttons refresh.
        /// </summary>
        private bool canMoveToNextAcc;
        private bool canMoveToPrevAcc;
        private bool canAddNewAccount;
        private bool canRemoveAccount;
        private bool canAddCurrentAccount;
        private bool canImportAllAccounts;

        private ObservableCollection<ASInterfaces.UserInterfaces.IAccount> alternateFilingAccounts;

        private Visibility manualImportVisibility;
        private Visibility noAccountsFoundVisibility;
        #endregion

        #region Constructor      

        public CreateAccountPageViewModel(string header, string stepName, string pageDescription)
        {
            StepName = stepName;
            Header = header;

            PageDescription = pageDescription;

            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";

            unregisteredAccounts = new ObservableCollection<EAccount>();                                
            AccountsToBeRegistered = new ObservableCollection<EAccount>();

            // Choices for an alternate filing account are copied once from the registered accounts
            // at construction and are not reloaded later in this class.
            alternateFilingAccounts = new ObservableCollection<ASInterfaces.UserInterfaces.IAccount>(UserAccountContext.Instance.GetRegisteredAccounts());
            
            // Subscribed before SharedDataFolder is assigned below, so any change notification
            // raised by that assignment reaches Instance_PropertyChanged and loads the installed
            // accounts.
            UserAccountContext.Instance.PropertyChanged += Instance_PropertyChanged;

            // Starts in new-account mode; the setter also sets the header and clears the two
            // import flags.
            NewAccountSelected = true;

            // The commands must exist before any Can... property is set, because those setters
            // call RaiseCanExecuteChanged on them; the assignments at the end of the constructor
            // depend on this order.
            prevAccountCommand = new RelayCommand(SetPrevAccountContent, () => CanMoveToPrevAcc);
            nextAccountCommand = new RelayCommand(SetNextAccountContent, () => CanMoveToNextAcc);
            addNewAccountCommand = new RelayCommand(AddNewAccount, () => CanAddNewAccount);
            addCurrentAccountCommand = new RelayCommand(AddCurrentAccount, () => CanAddCurrentAccount);

            removeAccCommand = new RelayCommand(RemoveSelectedAccount, () => CanRemoveAccount);
            importAllAccountsCommand = new RelayCommand(ImportAllAccounts, () => CanImportAllAccounts);
            
            // Both panels stay hidden until the folder load decides which one applies.
            ManualAccountImportVisibility = Visibility.Hidden;
            NoAccountsFoundVisibility = Visibility.Hidden;
            CanImportAllAccounts = true;

            // Fetch the local corporate data location from the user account context...
            if (UserAccountContext.Instance.SharedDataFolder == null)            
               UserAccountContext.Instance.SharedDataFolder = UserAccountContext.Instance.GetRegisteredSharedFolder();           
            
            else
              Instance_PropertyChanged(this, new PropertyChangedEventArgs("SharedDataFolder"));            
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Reloads the page when the context reports a new SharedDataFolder, and refreshes the
        /// import-all flag when it reports a change to AccountsToBeRegistered; other property names
        /// are ignored.
        /// </summary>
        private void Instance_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "SharedDataFolder")
            {
                string sharedDataFolder = UserAccountContext.Instance.SharedDataFolder;
               
                // The second argument is passed as false exactly as shown; the result becomes the
                // list that the next, previous and import-all commands walk.
                UnregisteredAccounts = new ObservableCollection<EAccount>(UserAccountContext.Instance.GetInstalledAccounts(sharedDataFolder, false));
                // Assigning a new collection replaces the shared list in the context, so accounts
                // queued for the previous folder are dropped on reload.
                AccountsToBeRegistered = new ObservableCollection<EAccount>();
                selectedAccountIndex = 0;

                if(UnregisteredAccounts.Count > 0)
                {
                    CurrentAccount = UnregisteredAccounts.First();
                    // Example: with 3 installed accounts the view shows index 0, next is enabled,
                    // and previous is disabled by the assignment below.
                    CanMoveToNextAcc = UnregisteredAccounts.Count > 1;

                    ManualAccountImportVisibility = Visibility.Visible;
                    NoAccountsFoundVisibility = Visibility.Hidden;
                }

                else
                {
                    CurrentAccount = null;
                    CanMoveToNextAcc = false;

                    ManualAccountImportVisibility = Visibility.Hidden;
                    NoAccountsFoundVisibility = Visibility.Visible;
                }

                CanMoveToPrevAcc = false;
                // The current account can be added only if one exists and no queued account
                // matches it by ICAO id, name and path.
                CanAddCurrentAccount = (CurrentAccount != null) && !AccountExists(CurrentAccount);

                // Import-all is forced back on only when the folder path really changed; a
                // repeated notification for the same folder leaves the flag as it was.
                if(currentSharedFolderPath != sharedDataFolder)
                {
                    currentSharedFolderPath = sharedDataFolder;
                    CanImportAllAccounts = true;
                }

            }

            else if(e.PropertyName == "AccountsToBeRegistered")            
                CanImportAllAccounts = !UnregisteredAccounts.All(x => AccountsToBeRegistered.Contains(x));           
        }

        #endregion

        #region Properties

        public string PageDescription
        {
            get => pageDescription;
            set
            {
                pageDescription = value;
                RaisePropertyChanged(() => PageDescription);
            }
        }      

        public string ContentHeader
        {
            get => contentHeader;
            set 
            {                
                 contentHeader = value;
                RaisePropertyChanged(() => ContentHeader);
            }
        }

        public string NewICAOId
        {
            get => newIcaoId;
            set
            {
                newIcaoId = value;
                RaisePropertyChanged(() => NewICAOId);
                // Add is enabled only when both the ICAO id and the name hold non-blank text; for
                // example an id of "ABCD" with a name of "  " keeps it disabled. The same check
                // runs in the NewAccName setter.
                CanAddNewAccount = !string.IsNullOrWhiteSpace(newIcaoId) && !string.IsNullOrWhiteSpace(newAccName);              
            }
        }

        public string NewAccName
        {
            get => newAccName;
            set
            {
                newAccName = value;
                RaisePropertyChanged(() => NewAccName);                
                CanAddNewAccount = !string.IsNullOrWhiteSpace(newIcaoId) && !string.IsNullOrWhiteSpace(newAccName);              
            }
        }

        public EAccount CurrentAccount
        {
            get => currentAccount;
            set
            {
                // Does not recompute CanAddCurrentAccount; every caller that moves the current
                // account does that itself.
                currentAccount = value;
                RaisePropertyChanged(() => CurrentAccount);               
            }
        }
        
        /// <summary>
        /// The three mode flags act as one choice: setting one to true clears the other two, while
        /// setting one to false changes nothing else, which also stops the mutual setters from
        /// looping.
        /// </summary>
        public bool NewAccountSelected
        {
            get => newAccountSelected;
            set 
            { 
                newAccountSelected = value;

                if (value)
                {                   
                    ContentHeader = "New Account";

                    ManualImportAccSelected = false;
                    AutoImportAccSelected = false;                 
                }

                RaisePropertyChanged(() => NewAccountSelected);
            }
        }

        public bool ManualImportAccSelected
        {
            get => manualImportAccSelected;
            set
            {
                manualImportAccSelected = value;

                if(value) 
                {
                    ContentHeader = "Import unregistered accounts";

                    // Visibility is recomputed on each switch into manual mode because
                    // UnregisteredAccounts may have been reloaded since the last switch.
                    if (UnregisteredAccounts.Count > 0)
                    {
                        ManualAccountImportVisibility = Visibility.Visible;
                        NoAccountsFoundVisibility = Visibility.Hidden;
                    }

                    else
                    {
                        ManualAccountImportVisibility = Visibility.Hidden;
                        NoAccountsFoundVisibility = Visibility.Visible;
                    }
                    

                    NewAccountSelected = false;
                    AutoImportAccSelected = false;

                   
                }
                RaisePropertyChanged(() => ManualImportAccSelected);
            }
        }

        public bool AutoImportAccSelected
        {
            get => autoImportAccSelected;
            set 
            { 
                autoImportAccSelected = value;

                if(value)
                {
                    ContentHeader = "Import all unregistered accounts";
                    NewAccountSelected = false;
                    ManualImportAccSelected = false;
                }

                RaisePropertyChanged(() => AutoImportAccSelected);
            }
        }

        public bool IsAlternateFilingAccEnabled
        {
            get => isAlternateFilingAccEnabled;
            set 
            { 
                isAlternateFilingAccEnabled = value;
                RaisePropertyChanged(() => IsAlternateFilingAccEnabled);                
            }
        }

        // Commands
        public RelayCommand NextAccCommand
        {
            get => nextAccountCommand;
        }
        
        public RelayCommand PrevAccCommand
        {
            get => prevAccountCommand;
        }

        public RelayCommand AddNewAccountCommand
        {
            get => addNewAccountCommand;
        }
        
        public RelayCommand RemoveAccCommand
        {
            get => removeAccCommand;
        }

        public RelayCommand AddCurrentAccountCommand
        {
            get => addCurrentAccountCommand;
        }

        public RelayCommand ImportAllAccountsCommand
        {
            get => importAllAccountsCommand;
        }

        public ObservableCollection<EAccount> UnregisteredAccounts
        {
            get => unregisteredAccounts;
            set 
            { 
                unregisteredAccounts = value;
                RaisePropertyChanged(() => UnregisteredAccounts);
                
            }
        }

        /// <summary>
        /// Has no backing field: it reads and writes the context's shared list, so every page that
        /// uses the context sees the same accounts.
        /// </summary>
        public ObservableCollection<EAccount> AccountsToBeRegistered
        {
            get => UserAccountContext.Instance.AccountsToBeRegistered;
            set 
            { 
                UserAccountContext.Instance.AccountsToBeRegistered = value;               
                RaisePropertyChanged(() => AccountsToBeRegistered);
            }
        }

        public ObservableCollection<ASInterfaces.UserInterfaces.IAccount> AlternateFilingAccounts
        {
            get => alternateFilingAccounts;
        }

        public ASInterfaces.UserInterfaces.IAccount SelectedAlternateFilingAccount
        {
            get => selectedAltFilingAcc;
            set 
            { 
                selectedAltFilingAcc = value;
                RaisePropertyChanged(() => SelectedAlternateFilingAccount);
            }
        }

        public EAccount SelectedAccountToBeRegistered
        {
            get => selectedAccToBeAdded;
            set 
            { 
                selectedAccToBeAdded = value;
                RaisePropertyChanged(() => SelectedAccountToBeRegistered);
                // Remove is enabled only while an item in the queued list is selected.
                CanRemoveAccount = (value != null);
            }
        }        

        public Visibility ManualAccountImportVisibility
        {
            get => manualImportVisibility;
            set
            {
                manualImportVisibility = value;
                RaisePropertyChanged(() => ManualAccountImportVisibility);
            }
        }

        public Visibility NoAccountsFoundVisibility
        {
            get => noAccountsFoundVisibility;
            set 
            { 
                noAccountsFoundVisibility = value;
                RaisePropertyChanged(() => NoAccountsFoundVisibility);
            }
        }
        
        private bool CanMoveToNextAcc
        {
            get => canMoveToNextAcc;
            set 
            { 
                canMoveToNextAcc = value;
                RaisePropertyChanged(() => CanMoveToNextAcc);
                // Notifies the command as well as the property, because the CanExecute lambda
                // reads this value and RelayCommand does not re-query it by itself.
                NextAccCommand.RaiseCanExecuteChanged();
            }
        }

        private bool CanMoveToPrevAcc
        {
            get => canMoveToPrevAcc;
            set 
            { 
                canMoveToPrevAcc = value;
                RaisePropertyChanged(() => CanMoveToPrevAcc);
                PrevAccCommand.RaiseCanExecuteChanged();
            }
        }
     
        private bool CanAddNewAccount
        {
            get => canAddNewAccount;
            set 
            { 
                canAddNewAccount = value;
                RaisePropertyChanged(() => CanAddNewAccount);
                AddNewAccountCommand.RaiseCanExecuteChanged();
            }
        }

        private bool CanRemoveAccount
        {
            get => canRemoveAccount;
            set
            {
                canRemoveAccount = value;
                RaisePropertyChanged(() => CanRemoveAccount);
                RemoveAccCommand.RaiseCanExecuteChanged();
            }
        }

        private bool CanAddCurrentAccount
        {
            get => canAddCurrentAccount;
            set 
            { 
                canAddCurrentAccount = value;
                RaisePropertyChanged(() => CanAddCurrentAccount);
                AddCurrentAccountCommand.RaiseCanExecuteChanged();
            }
        }

        private bool CanImportAllAccounts
        {
            get => canImportAllAccounts;
            set 
            { 
                canImportAllAccounts = value;
                RaisePropertyChanged(() => CanImportAllAccounts);
                ImportAllAccountsCommand.RaiseCanExecuteChanged();
            }
        }
#endregion

        #region Command Methods
        /// <summary>
        /// Duplicates are detected only by ICAO id, so a second entry with the same id but a
        /// different name is refused. Any exception thrown while building or queuing the account
        /// shows the error box and leaves the input fields as they were.
        /// </summary>
        private void AddNewAccount()
        {
            if (AccountsToBeRegistered.Where(e => e.ICAO_ID == NewICAOId).Count() == 0)
            {
                try
                {
                    EAccount newAccount = new EAccount();
                    newAccount.ICAO_ID = NewICAOId;
                    newAccount.Name = NewAccName;
                    // The account's path is the shared folder joined with its ICAO id; for example
                    // a folder "Data" and id "ABCD" gives "Data\ABCD".
                    newAccount.Path = System.IO.Path.Combine(UserAccountContext.Instance.SharedDataFolder, NewICAOId);
                    newAccount.EnableAlternateFilingAccount = IsAlternateFilingAccEnabled;

                    if (IsAlternateFilingAccEnabled)
                    {
                        // The alternate account is attached only while the option is enabled;
                        // otherwise the property is left at its default.
                        newAccount.AlternateFilingAccount = SelectedAlternateFilingAccount;
                    }

                    UserAccountContext.Instance.AddAccountToBeRegistered(newAccount);
                    RaisePropertyChanged(() => AccountsToBeRegistered);

                    // Clearing the id and name through their setters also turns the add command
                    // off again.
                    ResetNewAccFields();
                }

                catch (Exception)
                {
                    MessageBox.Show("Unable to add this account to the list. Please make sure, that the specified ICAO Id does not contain illigal characters.",
                                    "Failed to create new account",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error);

                }
               
            }
            else
            {
                MessageBox.Show("An account with ICAO ID: " + NewICAOId + " has already been added to the list. Please remove the account from the list, if you wish to overwrite it.",
                                    "Account has already been added.",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Queues the account currently shown in manual mode, then disables adding it again and
        /// updates import-all.
        /// </summary>
        private void AddCurrentAccount()
        {
            if (CurrentAccount != null)
            {
                UserAccountContext.Instance.AddAccountToBeRegistered(CurrentAccount);
                CanAddCurrentAccount = false;
                // Import-all stays available while at least one installed account is missing from
                // the queue, as judged by Contains on the shared list.
                CanImportAllAccounts = !UnregisteredAccounts.All(e => AccountsToBeRegistered.Contains(e));
                RaisePropertyChanged(() => AccountsToBeRegistered);
            }
        }

        /// <summary>
        /// Queues every installed account that Contains does not already find in the shared list
        /// and reports how many were added.
        /// </summary>
        private void ImportAllAccounts()
        {
            if(UnregisteredAccounts.Count > 0)
            {
                int importedAccounts = 0;

                foreach(EAccount account in UnregisteredAccounts)
                {
                    if (!AccountsToBeRegistered.Contains(account))
                    {
                        UserAccountContext.Instance.AddAccountToBeRegistered(account);
                        importedAccounts++;
                    }                               
                }

                // When every installed account was already queued, the count is 0, no message
                // appears and both flags keep their values.
                if(importedAccounts > 0)
                {
                    MessageBox.Show("Successfully added " + importedAccounts + " installed accounts to the list of accounts, that are to be registered.",
                                    "Accounts added",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Information);

                    // After a bulk import every installed account is queued, so neither import-all
                    // nor adding the current account has anything left to do.
                    CanImportAllAccounts = false;
                    CanAddCurrentAccount = false;
                }
            }

            else
            {
                MessageBox.Show("No installed account(s) have been found in the Corporate Data Location: " + UserAccountContext.Instance.SharedDataFolder,
                                    "No Installed Accounts Found.",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error);

            }
        }

        // Reset all fields in the New Account section.
        private void ResetNewAccFields()
        {
            NewICAOId = "";
            NewAccName = "";
            IsAlternateFilingAccEnabled = false;
            SelectedAlternateFilingAccount = null;            
        }

        /// <summary>
        /// Removing a queued account can make the current or other installed accounts addable
        /// again, so both flags are recomputed after the removal.
        /// </summary>
        private void RemoveSelectedAccount()
        {
            if(SelectedAccountToBeRegistered != null)
            {
                UserAccountContext.Instance.RemoveAccountToBeRegistered(SelectedAccountToBeRegistered);
                RaisePropertyChanged(() => AccountsToBeRegistered);

                // Unlike the navigation handlers, this checks CurrentAccount for null, since the
                // folder may have held no accounts.
                CanAddCurrentAccount = (CurrentAccount != null) && !AccountExists(CurrentAccount);
                CanImportAllAccounts = !UnregisteredAccounts.All(e => AccountsToBeRegistered.Contains(e));
            }
        }

        /// <summary>
        /// Moves to the next installed account; the guard keeps the index below Count - 1, so with
        /// 3 accounts it stops at index 2.
        /// </summary>
        void SetNextAccountContent()
        {
            if(selectedAccountIndex < UnregisteredAccounts.Count - 1)
            {
                selectedAccountIndex++;
                CurrentAccount = UnregisteredAccounts.ElementAt(selectedAccountIndex);

                // Example: moving from index 1 to 2 with Count 3 gives next false and previous
                // true.
                CanMoveToNextAcc = !(selectedAccountIndex + 1 == UnregisteredAccounts.Count);
                CanMoveToPrevAcc = !(selectedAccountIndex - 1 == -1);
                // No null check is needed here because ElementAt on a valid index always returns a
                // listed account.
                CanAddCurrentAccount = !AccountExists(CurrentAccount);           
            }
        }

        /// <summary>
        /// Mirror of SetNextAccountContent; the guard stops at index 0.
        /// </summary>
        void SetPrevAccountContent()
        {
            if (selectedAccountIndex > 0)
            {
                selectedAccountIndex--;
                CurrentAccount = UnregisteredAccounts.ElementAt(selectedAccountIndex);

                CanMoveToNextAcc = !(selectedAccountIndex + 1 == UnregisteredAccounts.Count);
                CanMoveToPrevAcc = !(selectedAccountIndex - 1 == -1);
                CanAddCurrentAccount = !AccountExists(CurrentAccount);
            }
        }       

        /// <summary>
        /// Matches on ICAO id, name and path together rather than on reference, so an equal account
        /// queued from another source also counts as present. Import-all and its flag use Contains
        /// instead.
        /// </summary>
        private bool AccountExists(ASInterfaces.UserInterfaces.IAccount account)
        {
            return AccountsToBeRegistered.Where(e => (e.ICAO_ID == account.ICAO_ID) &&
                                                      e.Name == account.Name &&
                                                      e.Path == account.Path).Count() > 0;
        }
        #endregion

        /// <summary>
        /// Does no work when the page is activated; the lists are loaded in the constructor and in
        /// the SharedDataFolder handler.
        /// </summary>
        public override void Activate()
        {
        }
    }
}
