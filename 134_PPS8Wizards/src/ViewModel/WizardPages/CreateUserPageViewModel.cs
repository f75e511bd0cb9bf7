/*
 * Lets the user attach a user name and password to each account and queue that user for
 * registration. Accounts come from UserAccountContext and are re-read when its
 * AccountsToBeRegistered changes or when the filter is toggled. Each account maps to a UserItem,
 * taken from a map of pending items keyed by ICAO_ID, or of already registered users keyed by
 * AccountId, or newly created on first selection. Selecting an account makes its item currentUser,
 * which Username and Password edit; any edit clears the validated flag, TestUser sets it after a
 * web service check, and only then does ApplyUser hand the user to the context, while RemoveUser
 * withdraws it.
 */
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using MessageBox = System.Windows.MessageBox;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class CreateUserPageViewModel : WizardPageViewModelBase
    {
        /// <summary>
        /// Pending items keyed by the account's ICAO_ID, added the first time an account without a
        /// user is selected.
        /// </summary>
        Dictionary<string, UserItem> usersToBeRegistered;
        /// <summary>
        /// Already registered users keyed by AccountId, filled once in the constructor and not
        /// pruned afterwards.
        /// </summary>
        Dictionary<long, UserItem> registeredUsers;
        ObservableCollection<EAccount> ppsAccounts;
        EAccount selectedAccount;
        UserItem currentUser;

        RelayCommand testUserCommand;
        RelayCommand applyUserCommand;
        RelayCommand removeUserCommand;
        string pageDescription;
        bool isAccountSelected;
        bool canEnterUserInfo;
        bool canApplyUser;
        bool isAccountFilterChecked;
        bool accountsFound;

        public CreateUserPageViewModel(string header, string stepName, string pageDescription)
        {
            StepName = stepName;
            Header = header;
            PageDescription = pageDescription;

            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";

            // The filter field is still false here, so this always loads all accounts on
            // construction.
            PPSAccounts = IsAccountFilterChecked ? UserAccountContext.Instance.GetAccountsWithNoUsers() : UserAccountContext.Instance.GetAllAccounts();
            // Counts all accounts regardless of the filter, so AccountsFound can be true while a
            // filtered list is empty.
            AccountsFound = UserAccountContext.Instance.GetAllAccounts().Count > 0;

            testUserCommand = new RelayCommand(TestUser);
            // Apply is gated on CanSaveUser; Remove is enabled only while the form is locked,
            // which is after Apply or for an already registered user.
            applyUserCommand = new RelayCommand(ApplyUser, () => CanSaveUser);
            removeUserCommand = new RelayCommand(RemoveUser, () => !CanEnterUserInfo);
            currentUser = new UserItem
            {
                User = new EUser()
            };
            UserAccountContext.Instance.PropertyChanged += Instance_PropertyChanged;

            usersToBeRegistered = new Dictionary<string, UserItem>();
            registeredUsers = new Dictionary<long, UserItem>();
            // Registered users start as validated and applied, so selecting their account locks
            // the fields and disables Apply; users without a CurrentAccount are skipped, and a
            // later user with the same AccountId replaces an earlier one.
            foreach (KeyValuePair<string, EUser> pair in UserAccountContext.Instance.GetRegisteredUsers())
            {
                UserItem item = new UserItem();
                item.HasBeenAppliedToAccount = true;
                item.HasBeenValidated = true;
                item.User = pair.Value;
                if (pair.Value.CurrentAccount != null)
                {
                    registeredUsers[pair.Value.CurrentAccount.AccountId] = item;
                }
            }
        }

        //Response to PropertyChanged event
        void Instance_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "AccountsToBeRegistered")
            {
                // Same reload as the constructor, but now the filter choice applies.
                PPSAccounts = IsAccountFilterChecked ? UserAccountContext.Instance.GetAccountsWithNoUsers() : UserAccountContext.Instance.GetAllAccounts();
                AccountsFound = UserAccountContext.Instance.GetAllAccounts().Count > 0;

                //Check that objects in the list are still there
                List<string> ICAOsToBeRemoved = new List<string>();
                // Built from PPSAccounts, which may be filtered, so pending items for accounts
                // hidden by the filter are dropped as well as ones for accounts that no longer
                // exist.
                List<string> currentICAOs = new List<string>(PPSAccounts.Select(x => x.ICAO_ID));
                foreach (KeyValuePair<string, UserItem> pair in usersToBeRegistered)
                {
                    if (!currentICAOs.Contains(pair.Key))
                        ICAOsToBeRemoved.Add(pair.Key);
                }

                // Keys are gathered first and removed in a second loop because removing from a
                // Dictionary while enumerating it throws.
                foreach (string ICAO in ICAOsToBeRemoved)
                {
                    usersToBeRegistered.Remove(ICAO);
                }
            }
        }

        public string PageDescription
        {
            get { return pageDescription; }
            set { pageDescription = value; RaisePropertyChanged(() => PageDescription); }
        }

        public RelayCommand TestUserCommand { get { return testUserCommand; } }
        public RelayCommand ApplyUserCommand { get { return applyUserCommand; } }
        public RelayCommand RemoveUserCommand { get { return removeUserCommand; } }

        public ObservableCollection<EAccount> PPSAccounts
        {
            get { return ppsAccounts; }
            set { ppsAccounts = value; RaisePropertyChanged(() => PPSAccounts); }
        }

        public EAccount SelectedAccount
        {
            get { return selectedAccount; }
            set
            {
                selectedAccount = value;
                RaisePropertyChanged(() => SelectedAccount);
                if (selectedAccount != null)
                {
                    // Lookup order is pending by ICAO_ID, then registered by AccountId, then a new
                    // item; the new item is stored at once, so text typed for an account survives
                    // switching to another account and back.
                    if (usersToBeRegistered.ContainsKey(selectedAccount.ICAO_ID))
                        currentUser = usersToBeRegistered[selectedAccount.ICAO_ID];
                    else if (registeredUsers.ContainsKey(selectedAccount.AccountId))
                        currentUser = registeredUsers[selectedAccount.AccountId];
                    else
                    {
                        currentUser = new UserItem { User = new EUser() };
                        currentUser.User.CurrentAccount = selectedAccount;
                        usersToBeRegistered[selectedAccount.ICAO_ID] = currentUser;
                    }
                    IsAccountSelected = true;
                    // Fields are locked for an item already applied, and Apply needs a passed test
                    // that has not been applied yet.
                    CanEnterUserInfo = !currentUser.HasBeenAppliedToAccount;
                    CanSaveUser = currentUser.HasBeenValidated && !currentUser.HasBeenAppliedToAccount;
                }
                else
                {
                    // A null selection empties the fields through the getters below, but leaves
                    // CanSaveUser as it was.
                    currentUser = null;
                    IsAccountSelected = false;
                    CanEnterUserInfo = false;
                }
                // Username and Password have no fields of their own, so raising them makes the
                // view re-read the new currentUser.
                RaisePropertyChanged(() => Username);
                RaisePropertyChanged(() => Password);
            }
        }

        public string Username
        {
            get
            {
                if (currentUser == null)
                    return "";
                return currentUser.User.UserName.UserName;
            }
            set
            {
                // Longer values are split after the third character, so "ABCsmith" becomes
                // EUserName("ABC", "smith"); three characters or fewer use the single-argument
                // constructor.
                if (value.Length > 3)
                {
                    string hqProperty = value.Substring(0, 3);
                    string name = value.Substring(3);
                    currentUser.User.UserName = new EUserName(hqProperty, name);
                }
                else
                    currentUser.User.UserName = new EUserName(value);

                // Any edit voids an earlier passed test, so TestUser must run again before Apply
                // is enabled; the Password setter does the same.
                CanSaveUser = false;
                currentUser.HasBeenValidated = false;

                RaisePropertyChanged(() => Username);
            }
        }

        public string Password
        {
            get
            {
                if (currentUser == null)
                    return "";
                return currentUser.User.Password;
            }
            set
            {
                currentUser.User.Password = value;

                CanSaveUser = false;
                currentUser.HasBeenValidated = false;

                RaisePropertyChanged(() => Password);
            }
        }

        public bool IsAccountFilterChecked
        {
            get { return isAccountFilterChecked; }
            set
            {
                isAccountFilterChecked = value;
                RaisePropertyChanged(() => IsAccountFilterChecked);
                // Toggling the filter reloads the list and clears the selection, which also
                // empties the fields.
                PPSAccounts = value ? UserAccountContext.Instance.GetAccountsWithNoUsers() : UserAccountContext.Instance.GetAllAccounts();
                SelectedAccount = null;
            }
        }

        public bool CanEnterUserInfo
        {
            get { return canEnterUserInfo; }
            set { canEnterUserInfo = value; RaisePropertyChanged(() => CanEnterUserInfo); RemoveUserCommand.RaiseCanExecuteChanged(); }
        }

        /// <summary>
        /// Private, but it still raises PropertyChanged and refreshes ApplyUserCommand, which is
        /// what enables or disables Apply.
        /// </summary>
        bool CanSaveUser
        {
            get { return canApplyUser; }
            set { canApplyUser = value; RaisePropertyChanged(() => CanSaveUser); ApplyUserCommand.RaiseCanExecuteChanged(); }
        }

        public bool IsAccountSelected
        {
            get { return isAccountSelected; }
            set { isAccountSelected = value; RaisePropertyChanged(() => IsAccountSelected); }
        }

        public bool AccountsFound
        {
            get { return accountsFound; }
            set { accountsFound = value; RaisePropertyChanged(() => AccountsFound); RaisePropertyChanged(() => NoAccountsFound); }
        }

        /// <summary>
        /// Computed from AccountsFound, which raises this name in its setter.
        /// </summary>
        public bool NoAccountsFound
        {
            get { return !AccountsFound; }
        }


        void ApplyUser()
        {
            if (currentUser != null)
            {
                currentUser.HasBeenAppliedToAccount = true;
                CanEnterUserInfo = false;
                CanSaveUser = false;
                // Validation is not rechecked here; the command's CanSaveUser gate is what ensures
                // a passed test.
                UserAccountContext.Instance.AddUserToBeRegistered(currentUser.User);
            }
        }

        void RemoveUser()
        {
            if (currentUser != null)
            {
                currentUser.HasBeenAppliedToAccount = false;
                CanEnterUserInfo = true;
                // After removal HasBeenAppliedToAccount is false, so Apply is re-enabled whenever
                // both user name and password are non-blank.
                CanSaveUser = !currentUser.HasBeenAppliedToAccount && !string.IsNullOrWhiteSpace(currentUser.User.Password) && !string.IsNullOrWhiteSpace(currentUser.User.UserName.UserName);
                UserAccountContext.Instance.RemoveUserToBeRegistered(currentUser.User);
            }
        }

        void TestUser()
        {
            // Short-circuit order means the web service is called only when there is a current
            // user and EUser; otherwise the failure branch runs.
            if (currentUser != null && currentUser.User != null && WebServiceFactoryFacade.GetControlPanelService().ValidateUserCredentials(currentUser.User))
            {
                MessageBox.Show("Username/Password OK!", "Username/Password Test", MessageBoxButton.OK, MessageBoxImage.Information);
                currentUser.HasBeenValidated = true;
                // Even after a passed test, Apply stays off for an item already applied or with a
                // blank user name or password.
                CanSaveUser = !currentUser.HasBeenAppliedToAccount &&
                    !string.IsNullOrWhiteSpace(currentUser.User.Password) &&
                    !string.IsNullOrWhiteSpace(currentUser.User.UserName.UserName);
            }
            else
            {
                MessageBox.Show("Username/Password verification failed!!", "Username/Password Test", MessageBoxButton.OK, MessageBoxImage.Warning);
                // currentUser can be null here, because a null user also lands in this branch.
                if (currentUser != null)
                    currentUser.HasBeenValidated = false;
                CanSaveUser = false;
            }
        }

        public override void Activate()
        {
            //Nothing needed
        }
    }

    /// <summary>
    /// Pairs an EUser with the page's state for it: whether its credentials passed TestUser and
    /// whether it has been handed to the context.
    /// </summary>
    public class UserItem
    {
        public bool HasBeenValidated { get; set; }
        public bool HasBeenAppliedToAccount { get; set; }
        public EUser User { get; set; }
    }
}
