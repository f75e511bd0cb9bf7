/*
 * Shows what the wizard is about to create and lets the user commit it. The page listens to the
 * shared UserAccountContext singleton through its PropertyChanged event and rebuilds its user list
 * and has-users/has-accounts flags whenever the pending users or accounts change there. Users are
 * copied into a collection owned by this page, while accounts are read and written straight
 * through the singleton. Committing asks for confirmation, calls the context's CommitChanges,
 * locks the page against cancelling or committing again, enables Next and moves forward.
 */
using SelnoTix.Domain.Users;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Forms;
using MessageBox = System.Windows.Forms.MessageBox;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class ConfirmationPageViewModel : WizardPageViewModelBase
    {
        string pageDescription;
        bool canCommitChanges;
        bool hasUsers;
        bool hasAccounts;
        EUser selectedUser;
        EAccount selectedAccount;
        RelayCommand createCommand;
        ObservableCollection<EUser> usersToBeRegistered;

        public ConfirmationPageViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;
            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";

            // Next stays disabled until a confirmed commit, so the wizard cannot move past this
            // page without the create step having run.
            AllowNext = false;
            AllowCancel = true;

            // The can-execute delegate reads CanCommitChanges, so its setter must call
            // RaiseCanExecuteChanged for a bound button to re-enable or disable.
            createCommand = new RelayCommand(CommitChanges, () => CanCommitChanges);
            CanCommitChanges = true;

            // The handler keeps UsersToBeRegistered and the Has* flags in step with changes made
            // through the shared context rather than through this page.
            UserAccountContext.Instance.PropertyChanged += Instance_PropertyChanged;
        }

        void Instance_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "UsersToBeRegistered")
            {
                // A new collection is built from the dictionary's values on each change, so the
                // bound list is replaced as a whole rather than edited in place.
                UsersToBeRegistered = new ObservableCollection<EUser>(UserAccountContext.Instance.UsersToBeRegistered.Values);
                HasUsers = UsersToBeRegistered.Count > 0;
            }
            else if (e.PropertyName == "AccountsToBeRegistered")
            {
                // AccountsToBeRegistered comes from the context and may be null, so the null check
                // comes before Count.
                HasAccounts = AccountsToBeRegistered != null && AccountsToBeRegistered.Count > 0;
            }
        }

        public RelayCommand CreateCommand { get { return createCommand; } }

        public bool CanCommitChanges
        {
            get { return canCommitChanges; }
            // Without RaiseCanExecuteChanged the command would keep its old enabled state even
            // after the flag changes.
            set { canCommitChanges = value; RaisePropertyChanged(() => CanCommitChanges); CreateCommand.RaiseCanExecuteChanged(); }
        }

        public bool HasAccounts
        {
            get { return hasAccounts; }
            // HasNoAccounts has no field of its own and is computed from HasAccounts, so it must
            // be raised here for its bindings to refresh; HasUsers below does the same for
            // HasNoUsers.
            set { hasAccounts = value; RaisePropertyChanged(() => HasAccounts); RaisePropertyChanged(() => HasNoAccounts); }
        }

        public bool HasUsers
        {
            get { return hasUsers; }
            set { hasUsers = value; RaisePropertyChanged(() => HasUsers); RaisePropertyChanged(() => HasNoUsers); }
        }

        public bool HasNoAccounts
        {
            get { return !HasAccounts; }
        }

        public bool HasNoUsers
        {
            get { return !HasUsers; }
        }

        public ObservableCollection<EUser> UsersToBeRegistered
        {
            get { return usersToBeRegistered; }
            set { usersToBeRegistered = value; RaisePropertyChanged(() => UsersToBeRegistered); }
        }

        /// <summary>
        /// No backing field: reads and writes go straight to the singleton, so setting this changes
        /// the shared collection seen by other code.
        /// </summary>
        public ObservableCollection<EAccount> AccountsToBeRegistered
        {
            get { return UserAccountContext.Instance.AccountsToBeRegistered; }
            set { UserAccountContext.Instance.AccountsToBeRegistered = value; RaisePropertyChanged(() => AccountsToBeRegistered); }
        }

        public EAccount SelectedAccount
        {
            get { return selectedAccount; }
            set { selectedAccount = value; RaisePropertyChanged(() => SelectedAccount); }
        }

        public EUser SelectedUser
        {
            get { return selectedUser; }
            set { selectedUser = value; RaisePropertyChanged(() => SelectedUser); }
        }

        public string PageDescription
        {
            get { return pageDescription; }
            set { pageDescription = value; RaisePropertyChanged(() => PageDescription); }
        }

        private void CommitChanges()
        {
            // This is the Windows Forms MessageBox from the alias above, which blocks until
            // answered; choosing No changes nothing, so the command can run again.
            DialogResult result = MessageBox.Show("Accounts and Users are about to be created and registered. Are you sure?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (result == DialogResult.Yes)
            {
                // The flags are set only after CommitChanges returns, so if it throws, the page
                // keeps its pre-commit state with Cancel allowed and Next disabled.
                UserAccountContext.Instance.CommitChanges(UserAccountContext.CommitChangeType.Default);

                AllowCancel = false;
                AllowNext = true;
                // Clearing this disables CreateCommand, so the same changes cannot be committed
                // twice from this page.
                CanCommitChanges = false;
                UserAccountContext.Instance.HasCommittedChanges = true;
                // Moves on only after HasCommittedChanges is set on the context.
                NavigateForward();
            }
        }

        public override void Activate()
        {
            //Nothing needed
        }
    }
}
