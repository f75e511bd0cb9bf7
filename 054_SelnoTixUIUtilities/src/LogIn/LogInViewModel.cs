/*
 * View model for a login dialog. It lists installed user names, holds the entered name and
 * password, and reports an error message. CloseCommand runs DoClose, which resolves the user,
 * registering a new one when the name is not installed. DoClose then checks the password, records
 * auto-login state, stores AssociatedUser and calls AfterSuccessfullLogIn. Callers start the flow
 * with PerformLogIn, which may skip the dialog entirely when auto-login applies. CancelCommand
 * hides the dialog and calls AfterCancel.
 */
using SelnoTix.Domain.Configurations.Mediator.User;
using SelnoTix.UIInfrastructure.ViewModels;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.UIUtilities.LogIn
{
    public class LogInViewModel : ASViewModelBase
    {
        /// <summary>
        /// The user list is loaded before the commands exist, so the name list is ready from the
        /// first binding.
        /// </summary>
        public LogInViewModel()
        {
            InitializeAvailableUserNames();
            InitializeCommands();
        }

        #region Commands
        protected void InitializeCommands()
        {
            // The close command stays disabled until both the user name and the password are
            // non-empty.
            CloseCommand = new RelayCommand(DoClose, DoClose_CanExecute);
            CancelCommand = new RelayCommand(DoCancel, DoCancel_CanExecute);
        }

        protected void InitializeAvailableUserNames()
        {
            // A new collection instance replaces the old one, so the property change that follows
            // is needed for bindings to see it.
            m_AvailableUserNames = new ObservableCollection<string>(this.GetAvailableUserNames());
            RaisePropertyChanged(() => AvailableUserNames);
        }

        private List<string> GetAvailableUserNames()
        {
            // Returns installed user names sorted with the default string comparer.
            return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Select(u => u.UserName.UserName).OrderBy(u => u).ToList();
        }

        public string LogInError
        {
            get { return m_LogInError; }
            set
            {
                m_LogInError = value;
                RaisePropertyChanged(() => LogInError);
                // ShouldShowLoginError is derived from LogInError, so both notifications are
                // raised.
                RaisePropertyChanged(() => ShouldShowLoginError);
            }
        }

        public bool ShouldShowLoginError
        {
            get
            {
                return !String.IsNullOrEmpty(LogInError);
            }
        }

        protected void DoClose()
        {
            // Clears any earlier message before validating again.
            LogInError = null;
            if (string.IsNullOrEmpty(UserName))
            {
                LogInError = "Username is missing";
                return;
            }
            // Installed names are matched without regard to case.
            IUser installedCurrentUser = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().ToList().FirstOrDefault(u => u.UserName.UserName.ToUpperInvariant() == UserName.ToUpperInvariant());
            if (installedCurrentUser == null)
            {
                string upperCaseUsername = UserName.ToUpper();
                
                // An unknown name is split into a three-letter prefix and the remaining name. For
                // example, "abcjohn" gives prefix "ABC" and name "JOHN", so four or more
                // characters are needed.
                if (upperCaseUsername.Length > 3)
                {
                    // The empty EUserName is a placeholder that the split name replaces below.
                    var newUser = new Domain.Users.EUser() { UserName = new Domain.Configurations.Entity.Users.EUserName(""), Password = this.Password };
                    var prefix = upperCaseUsername.Substring(0, 3);
                    var regularUserName = upperCaseUsername.Substring(3);
                    
                    newUser.UserName = new Domain.Configurations.Entity.Users.EUserName(prefix, regularUserName);

                    
                    if(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CheckUserValidity(newUser, this.Password).UserCheckSucceeded)
                    {
                        // The account is looked up by the prefix part of the new user's name; the
                        // user is only added when that account is installed.
                        IAccount installedCurrentAccount = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAccountFromICAOName(newUser.UserName.AccountPrefix);
                        if (installedCurrentAccount != null)
                        {
                            newUser.CurrentAccount = installedCurrentAccount;
                            if(!ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(installedCurrentAccount).Contains(newUser))
                            {
                                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AddUser(newUser);

                                // Saves the user list, refreshes the names shown, then looks the
                                // user up again so the installed instance is used from here on.
                                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.UpdateOnlyUsers();
                                InitializeAvailableUserNames();
                                installedCurrentUser = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().ToList().FirstOrDefault(u => u.UserName.UserName.ToUpperInvariant() == UserName.ToUpperInvariant());
                            }
                        }
                        else
                        {
                            LogInError = "Account to selected User is not installed on this machine";
                            return;
                        }
                    }
                    else
                    {
                        LogInError = "Invalid username or password. Please try again.";
                        return;
                    }
                }
                else
                {
                    LogInError = "Invalid username. Please try again.";
                    return;
                }
            }

            // Every path that reaches this point checks the password again against the resolved
            // user.
            if (!ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CheckUserValidity(installedCurrentUser, Password).UserCheckSucceeded)
            {
                LogInError = "Invalid username or password. Please try again.";
                return;
            }


            // Under AfterFirstLogIn, a successful login is recorded once per user, which lets
            // later PerformLogIn calls skip the dialog.
            if(ConfigurationHelper.GetConfiguration(installedCurrentUser).Features.AutoLogInSettings == Business.Configuration.Model.AutoLogInSettings.AfterFirstLogIn
                && !MLoginManager.Instance().LoggedInUsers.ContainsKey(installedCurrentUser))
            {
                MLoginManager.Instance().LoggedInUsers.Add(installedCurrentUser, installedCurrentUser);
            }

            // AssociatedUser is set before the callback runs, so the callback can read it.
            this.AssociatedUser = installedCurrentUser;
            this.PerformAfterSuccessfullLogIn(this.AssociatedUser);
            ShowLogIn = false;
        }

        protected virtual void PerformAfterSuccessfullLogIn(IUser user)
        {
            if(this.AfterSuccessfullLogIn != null)
            {
                this.AfterSuccessfullLogIn();
            }
        }

        /// <summary>
        /// Hides the dialog before notifying, then calls AfterCancel when one is set.
        /// </summary>
        protected void DoCancel()
        {
            ShowLogIn = false;
            PerformAfterCancel();
        }

        bool DoClose_CanExecute()
        {
            if (String.IsNullOrEmpty(UserName) || String.IsNullOrEmpty(Password))
                return false;

            return true;
        }

        bool DoCancel_CanExecute()
        {
            return true;
        }

        #endregion

        #region Properties

        public bool ShowLogIn
        {
            get { return m_ShowLogIn; }
            set 
            { 
                m_ShowLogIn = value;
                RaisePropertyChanged(() => ShowLogIn);
            }
        }

        /// <summary>
        /// These callbacks take no arguments; after DoClose the logged-in user is available through
        /// AssociatedUser.
        /// </summary>
        public Action AfterSuccessfullLogIn { get; set; }

        public Action AfterCancel { get; set; }

        /// <summary>
        /// Entry point for a login request. A null user just shows or hides the dialog according to
        /// showLogIn.
        /// </summary>
        public void PerformLogIn(IUser user, bool showLogIn = true)
        {
            this.LogInError = null;
            this.Password = null;
            if (user != null)
            {
                // just check if auto login is set and user has already been logged in
                if (ConfigurationHelper.GetConfiguration(user).Features.AutoLogInSettings == Business.Configuration.Model.AutoLogInSettings.AllowAutoLogIn
                    || (ConfigurationHelper.GetConfiguration(user).Features.AutoLogInSettings == Business.Configuration.Model.AutoLogInSettings.AfterFirstLogIn
                    && MLoginManager.Instance().LoggedInUsers.ContainsKey(user)))
                {
                    // Auto-login applies here, so the dialog is not shown and the success callback
                    // runs directly. AssociatedUser is not updated on this path.
                    ShowLogIn = false;
                    this.PerformAfterSuccessfullLogIn(user);
                    return;
                }
                // The list is refreshed first so the preselected name is among the available
                // names.
                this.InitializeAvailableUserNames();
                // Setting UserName also clears Password and LogInError through its setter.
                this.UserName = user.UserName.UserName;
            }
            this.ShowLogIn = showLogIn;


        }

        void PerformAfterCancel()
        {
            if(this.AfterCancel == null)
            {
                return;
            }
            this.AfterCancel();
        }

        public ObservableCollection<string> AvailableUserNames
        {
            get { return m_AvailableUserNames; }
        }

        /// <summary>
        /// Shares m_UserName with UserName and raises the UserName notification, so both properties
        /// show the same value.
        /// </summary>
        public string NewUserName
        {
            get { return m_UserName; }
            set
            {
                LogInError = null;
                Password = null;
                m_UserName = value;
                RaisePropertyChanged(() => this.UserName);
            }
        }

        public string UserName
        {
            get { return m_UserName; }
            set
            {
                // Picking a different name discards the typed password and any earlier error.
                LogInError = null;
                Password = null;
                m_UserName = value;
                RaisePropertyChanged(() => UserName);
            }
        }

        public string Password
        {
            get { return m_Password; }
            set
            {
                m_Password = value;
                RaisePropertyChanged(() => Password);
            }
        }

        public RelayCommand CloseCommand
        {
            get { return m_CloseCommand; }
            set { m_CloseCommand = value; }
        }

        public RelayCommand CancelCommand
        {
            get { return m_CancelCommand; }
            set { m_CancelCommand = value; }
        }

        public IUser AssociatedUser
        {
            get { return m_AssociatedUser; }
            set { m_AssociatedUser = value; }
        }

        #endregion Properties

        #region members

        bool m_ShowLogIn;

        RelayCommand m_CloseCommand;

        RelayCommand m_CancelCommand;

        string m_UserName;

        string m_Password;

        string m_LogInError;

        ObservableCollection<String> m_AvailableUserNames;

        IUser m_AssociatedUser;

        #endregion members
    }
}
