/*
 * The validate command can run only while both fields are filled, and each change to either field
 * re-checks that. Validate builds a user from the entered name and password and looks up a
 * registered account by the user name's account prefix. It then checks the credentials through the
 * control panel web service. On failure it only sets the status message, so the page stays put. On
 * success it queues the user, and the account if it is new, in the shared UserAccountContext
 * singleton, commits, enables Next and moves forward.
 */
using System.IO;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;

namespace PPS8Wizards.ViewModel.WizardPages
{
    /// <summary>
    /// Page of the user-and-account wizard: the crew briefing user name (account prefix + name) and password
    /// are tested online; a valid user is registered together with the account of its prefix (taken from the
    /// registered accounts, else created in the corporate data folder), and the wizard moves on.
    /// </summary>
    public class CreateUserAccountPageViewModel : WizardPageViewModelBase
    {
        private string pageDescription;
        private string username;
        private string password;
        private string statusMessage;

        public CreateUserAccountPageViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;
            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";
            AllowNext = false;
            // The user name must hold a non-whitespace character, but the password only has to be
            // non-empty, so a password of spaces passes.
            ValidateCommand = new RelayCommand(Validate, () => !string.IsNullOrWhiteSpace(Username) && !string.IsNullOrEmpty(Password));
        }

        public string PageDescription { get => pageDescription; set => Set(ref pageDescription, value); }
        public string UserNameTextBoxName { get; set; }
        public string PasswordTextBoxName { get; set; }
        public string ValidateMessage { get; set; }
        public string ValidateErrorMessage { get; set; }
        public string StatusMessage { get => statusMessage; set => Set(ref statusMessage, value); }
        public RelayCommand ValidateCommand { get; }

        public string Username
        {
            get => username;
            // Raising CanExecuteChanged after each change lets a bound Validate button re-read the
            // predicate; without it the button would keep the state it had at construction.
            set { Set(ref username, value); ValidateCommand.RaiseCanExecuteChanged(); }
        }

        public string Password
        {
            get => password;
            set { Set(ref password, value); ValidateCommand.RaiseCanExecuteChanged(); }
        }

        private void Validate()
        {
            UserAccountContext context = UserAccountContext.Instance;
            // The first three characters of the user name are its account prefix.
            EUser user = new EUser { UserName = new EUserName(Username), Password = Password };
            string icaoId = user.UserName.AccountPrefix;
            // If no registered account has this prefix, account stays null, and that null later
            // decides whether a new account must be registered.
            EAccount account = context.GetAllAccounts().FirstOrDefault(a => a.ICAO_ID == icaoId);
            // The user gets an account before the credential check because the service takes the
            // whole user, but the new account is only registered if the check passes.
            user.CurrentAccount = account ?? new EAccount { ICAO_ID = icaoId, Name = icaoId };

            // A failed check adds nothing to the context and leaves AllowNext false.
            if (!WebServiceFactoryFacade.GetControlPanelService().ValidateUserCredentials(user))
            {
                StatusMessage = ValidateErrorMessage;
                return;
            }

            StatusMessage = ValidateMessage;
            if (account == null)
            {
                // The shared data folder is looked up only when not yet known, then reused; with
                // prefix "ABC" the new account's path becomes that folder combined with "ABC".
                context.SharedDataFolder = context.SharedDataFolder ?? context.GetRegisteredSharedFolder();
                ((EAccount)user.CurrentAccount).Path = Path.Combine(context.SharedDataFolder, icaoId);
                context.AddAccountToBeRegistered((EAccount)user.CurrentAccount);
            }
            context.AddUserToBeRegistered(user);
            context.LastUserAddedToBeRegistered = user;
            // If CommitChanges throws, HasCommittedChanges and AllowNext are not set and the
            // wizard does not move on.
            context.CommitChanges(UserAccountContext.CommitChangeType.Default);
            context.HasCommittedChanges = true;
            AllowNext = true;
            // A successful validation moves the wizard forward at once, without the Next button
            // being pressed.
            NavigateForward();
        }

        /// <summary>
        /// Nothing is reset on activation, so the entered name, password and status survive a
        /// return to this page.
        /// </summary>
        public override void Activate()
        {
        }
    }
}
