/*
 * Backs a SQL Server settings screen. The constructor copies the role, server name, user name,
 * password and connection string from the application's SqlServerSettings into bindable
 * properties, and lists every SQLRoleType value for selection. Each property setter raises
 * PropertyChanged, whose handler makes the save command re-query CanSaveChanges, so Save is
 * enabled while any value differs from the settings object. SaveChanges writes the edited values
 * into that object and saves it through ApplicationSettings; if saving throws, it restores the old
 * values and reports the error. The role is held both as an enum for binding and as a string,
 * converted by GetSQLRoleType and GetSQLRoleString.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Forms;

namespace PPS8SettingsManager.ViewModels
{
    public class SqlSettingsViewModel : ViewModelBase
    {
        private ASLog s_log;
        private RelayCommand saveChangesCommand;
        private ObservableCollection<SQLRoleType> sqlRoles;
        private ISqlServerSettings sqlServerSettings;
        private SQLRoleType selectedSqlRole;
        /// <summary>
        /// Mirrors selectedSqlRole in the string form stored in the settings. Only the
        /// SelectedSqlRole setter updates it, so the role must be assigned through that property.
        /// </summary>
        private string selectedSqlRoleString;
        private string sqlServername;
        private string sqlUsername;
        private string sqlPassword;
        private string sqlConnectionString;

        public SqlSettingsViewModel()
        {
            s_log = ASLogManager.Instance.GetLogger(typeof(SqlSettingsViewModel));
            // This settings object is both the baseline that CanSaveChanges compares against and
            // the object that SaveChanges writes into before saving.
            sqlServerSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.SqlServerSettings;

            // Setup SQL roles
            saveChangesCommand = new RelayCommand(SaveChanges, CanSaveChanges);
            // The list includes SQLRoleType.None, which becomes an empty role string when the user
            // selects it.
            sqlRoles = new ObservableCollection<SQLRoleType>(
                Enum.GetValues(typeof(SQLRoleType)).Cast<SQLRoleType>());
            SelectedSqlRole = GetSQLRoleType(sqlServerSettings.Role);

            // Initialize SQL properties
            SqlServername = sqlServerSettings.Servername;
            SqlUsername = sqlServerSettings.Username;
            SqlPassword = sqlServerSettings.Password;
            SqlConnectionString = sqlServerSettings.ConnectionString;

            // Handle when any property has changed
            this.PropertyChanged += SqlSettingsViewModel_PropertyChanged;
        }
        /// <summary>
        /// Runs for every property change and re-evaluates CanSaveChanges, so the Save button
        /// follows each edit. The handler is attached only after the initial values are set, so
        /// those first assignments trigger no CanExecuteChanged.
        /// </summary>
        void SqlSettingsViewModel_PropertyChanged(object sender,
            System.ComponentModel.PropertyChangedEventArgs e)
        {
            SaveChangesCommand.RaiseCanExecuteChanged();
        }

        #region Commands

        public RelayCommand SaveChangesCommand
        {
            get { return saveChangesCommand; }
        }

        #endregion

        #region SqlRoles

        public ObservableCollection<SQLRoleType> SqlRoles
        {
            get { return sqlRoles; }
        }

        public SQLRoleType SelectedSqlRole
        {
            get
            {
                return selectedSqlRole;
            }
            set
            {
                selectedSqlRole = value;
                selectedSqlRoleString = GetSQLRoleString(value);
                RaisePropertyChanged(() => SelectedSqlRole);
            }
        }

        public string SqlServername
        {
            get { return sqlServername; }
            set
            {
                sqlServername = value;
                RaisePropertyChanged(() => SqlServername);
            }
        }

        public string SqlUsername
        {
            get { return sqlUsername; }
            set
            {
                sqlUsername = value;
                RaisePropertyChanged(() => SqlUsername);
            }
        }

        public string SqlPassword
        {
            get { return sqlPassword; }
            set
            {
                sqlPassword = value;
                RaisePropertyChanged(() => SqlPassword);
            }
        }

        public string SqlConnectionString
        {
            get { return sqlConnectionString; }
            set
            {
                sqlConnectionString = value;
                RaisePropertyChanged(() => SqlConnectionString);
            }
        }

        #endregion

        private bool CanSaveChanges()
        {
            // The stored role is compared with the normalized string, not the enum. An
            // unrecognized stored role such as "Foo" maps to None and an empty string, and a
            // stored "local" maps to "Local"; either way the two differ and Save is enabled
            // straight away.
            bool rolesChanged = sqlServerSettings.Role != selectedSqlRoleString;
            bool servernameChanged = sqlServerSettings.Servername != SqlServername;
            bool usernameChanged = sqlServerSettings.Username != SqlUsername;
            bool passwordChanged = sqlServerSettings.Password != SqlPassword;
            bool connectionStringChanged = sqlServerSettings.ConnectionString != SqlConnectionString;

            // Each comparison is an ordinal string inequality, so a case-only edit to a text field
            // counts as a change; the method returns false only when all five values match.
            return rolesChanged || servernameChanged || usernameChanged || passwordChanged || connectionStringChanged;
        }

        private void SaveChanges()
        {
            // The shared settings object is updated before saving; on failure its previous
            // values are restored so Save stays enabled.
            string oldRole = sqlServerSettings.Role;
            string oldServername = sqlServerSettings.Servername;
            string oldUsername = sqlServerSettings.Username;
            string oldPassword = sqlServerSettings.Password;
            string oldConnectionString = sqlServerSettings.ConnectionString;
            sqlServerSettings.Role = selectedSqlRoleString;
            sqlServerSettings.Servername = SqlServername;
            sqlServerSettings.Username = SqlUsername;
            sqlServerSettings.Password = SqlPassword;
            sqlServerSettings.ConnectionString = SqlConnectionString;

            try
            {
                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.SaveSqlServerSettings(sqlServerSettings);
                // The settings object now holds the edited values, so CanSaveChanges returns false
                // and Save is disabled.
                SaveChangesCommand.RaiseCanExecuteChanged();
            }
            catch (Exception e)
            {
                sqlServerSettings.Role = oldRole;
                sqlServerSettings.Servername = oldServername;
                sqlServerSettings.Username = oldUsername;
                sqlServerSettings.Password = oldPassword;
                sqlServerSettings.ConnectionString = oldConnectionString;
                SaveChangesCommand.RaiseCanExecuteChanged();
                string message = "Unable to save the SQL Server Connection settings to the registry.";
                string caption = "Failed to save SQL settings.";
                // The failure is logged before the modal message box, which blocks until the user
                // closes it.
                s_log.CriticalError(message, e);
                MessageBox.Show(message, caption,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Matches case-insensitively by lowering the input, so "ClientToSql" and "CLIENTTOSQL"
        /// both give Client; null or any other text gives None.
        /// </summary>
        private SQLRoleType GetSQLRoleType(string sqlRoleString)
        {
            if (sqlRoleString != null)
            {
                sqlRoleString = sqlRoleString.ToLower();
                if (sqlRoleString == "local")
                    return SQLRoleType.Local;
                else if (sqlRoleString == "clienttosql")
                    return SQLRoleType.Client;
                else if (sqlRoleString == "sqlserver")
                    return SQLRoleType.Server;
            }

            return SQLRoleType.None;
        }

        /// <summary>
        /// Reverses GetSQLRoleType for the three known roles, so GetSQLRoleType("local") followed
        /// by this method gives "Local". None yields an empty string, which SaveChanges then stores
        /// as the role.
        /// </summary>
        private string GetSQLRoleString(SQLRoleType sqlRoleType)
        {
            if (sqlRoleType == SQLRoleType.Local)
                return "Local";
            else if (sqlRoleType == SQLRoleType.Client)
                return "ClientToSql";
            else if (sqlRoleType == SQLRoleType.Server)
                return "SqlServer";
            else
                return string.Empty;
        }
    }
}
