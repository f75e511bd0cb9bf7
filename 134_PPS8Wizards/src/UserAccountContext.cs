/*
 * Collects the accounts and users chosen in a setup wizard and writes them into the domain
 * settings, the shared data folder and the registry. One lazily created instance loads the
 * registered accounts and users through the registry adapter, both when it is built and on reset.
 * Wizard pages then add or remove pending accounts and users, and read merged views such as
 * accounts without users. CommitChanges uses that shared state. It copies new accounts into the
 * shared folder and registers accounts and users. It then either saves settings directly when the
 * process runs as administrator, or builds a quoted argument string of registry leaves and hands
 * it to RegistryUtility for an elevated write.
 */
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASRegistryDataUtility;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight;
using CommonServiceLocator;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Windows;
using System.Xml.Linq;

namespace PPS8Wizards
{
    public class UserAccountContext: ViewModelBase
    {
        #region Member variables

        /// <summary>
        /// Both the adapter and the domain settings are recreated by every
        /// InitializedRegisteredAccUsers call, so a reset discards domain changes that were never
        /// committed.
        /// </summary>
        private MRegistrySettingsAdapter regAdapter;
        private EDomainSettings domainSettings;

        /// <summary>
        /// Keyed by ICAO_ID; a later registry entry with the same ICAO_ID replaces an earlier one.
        /// </summary>
        private Dictionary<string, EAccount> registeredAccounts;
        /// <summary>
        /// Maps the account id from a user's CurrentAccount value to the user name. Users whose
        /// value does not parse as a long are left out, and if two users share one account, only
        /// the last one is kept.
        /// </summary>
        private Dictionary<long, string> registeredUsers;        

        /// <summary>
        /// Pending users are keyed by the ICAO_ID of their current account, so each account holds
        /// at most one pending user.
        /// </summary>
        private Dictionary<string, EUser> usersToBeRegistered;
        private ObservableCollection<EAccount> unregisteredAccounts;
        /// <summary>
        /// -1 means no id has been handed out yet in this session. AddAccountToRegistry then asks
        /// the adapter for the first id and increments from there.
        /// </summary>
        private long accountId = -1;
        
        private string sharedDataFolderPath;
        private string defaultConfigDir;

        private const string AccountInfoXmlName = "AccountInfo.xml";
        private const string DefaultConfigFolderName = "PPS Default Config";

        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(UserAccountContext));
        #endregion

        /// <summary>
        /// Default reports failures in a message box, while the other values return the exception
        /// message in the Result. When the process is not administrator, AsAdministrator and
        /// OnlyNewAccounts also choose what the elevated registry write contains.
        /// </summary>
        public enum CommitChangeType
        {
            Default = 0,
            AsAdministrator = 1,
            OnlyNewAccounts = 2
        }

        #region Singleton Implementation

        /// <summary>
        /// Private, so Instance is the only way to create the context.
        /// </summary>
        private UserAccountContext()
        {
            InitUserAccountContext();
        }

        /// <summary>
        /// InitializedRegisteredAccUsers must run before defaultConfigDir is computed, because it
        /// creates domainSettings.
        /// </summary>
        private void InitUserAccountContext()
        {
            AccountsToBeRegistered = new ObservableCollection<EAccount>();
            UsersToBeRegistered = new Dictionary<string, EUser>();
            InitializedRegisteredAccUsers();
            // Goes one level above the flight planning program folder: for a program folder
            // Root\Program, the result is Root\System\PPS Default Config.
            defaultConfigDir = domainSettings.FlightPlanningProgramDir.DirectoryInfo.Parent.FullName;
            defaultConfigDir
                = Path.Combine(defaultConfigDir, "System", DefaultConfigFolderName);
        }

        public bool HasCommittedChanges { get; set; }

        public ObservableCollection<EAccount> AccountsToBeRegistered
        {
            get { return unregisteredAccounts; }
            set
            {
                unregisteredAccounts = value;
                RaisePropertyChanged(() => AccountsToBeRegistered);
            }
        }

        public Dictionary<string, EUser> UsersToBeRegistered
        {
            get { return usersToBeRegistered; }
            set
            {
                usersToBeRegistered = value;
                RaisePropertyChanged(() => UsersToBeRegistered);
            }
        }

        private static object syncLock= new object();
        private static volatile UserAccountContext instance = null;

        /// <summary>
        /// Double-checked locking: the volatile field is read once outside the lock and read again
        /// inside it, so two threads cannot each construct an instance.
        /// </summary>
        public static UserAccountContext Instance 
        {
            get 
            {
                if (instance == null)
                {
                    lock (syncLock)
                    {
                        if (instance == null)
                            instance = new UserAccountContext();
                    }
                }
                
                return instance;
            }
        }

        /// <summary>
        /// Takes the same lock as creation. It clears accountId so the next commit asks the adapter
        /// for a fresh id, empties the pending collections and reloads the registry state.
        /// </summary>
        public void ResetUserAccountContext()
        {
            lock (syncLock)
            {
                accountId = -1;
                InitUserAccountContext();
            }
        }
                

        #endregion

        public string SharedDataFolder
        {
            get { return sharedDataFolderPath; }
            set 
            { 
                sharedDataFolderPath = value;
                RaisePropertyChanged(() => SharedDataFolder);
            }
        }

        /// <summary>
        /// Returns the shared path stored in the domain settings, or an empty string when none is
        /// set; the cast expects SharedDataPath to hold an ASPath.
        /// </summary>
        public string GetRegisteredSharedFolder()            
        {
            if (domainSettings.SharedDataPath != null)
            {
                return ((ASPath)domainSettings.SharedDataPath).Path;
            }
            return string.Empty;
        }


        /// <summary>
        /// Duplicates are not checked. The property notification is raised in addition to the
        /// collection's own change events, so bindings on the property itself also refresh.
        /// </summary>
        public void AddAccountToBeRegistered(EAccount account)
        {
            AccountsToBeRegistered.Add(account);
            RaisePropertyChanged(() => AccountsToBeRegistered);
        }

        /// <summary>
        /// Removing an account also drops the pending user keyed by that account's ICAO_ID.
        /// </summary>
        public void RemoveAccountToBeRegistered(EAccount account)
        {
            AccountsToBeRegistered.Remove(account);
            RaisePropertyChanged(() => AccountsToBeRegistered);
            if (UsersToBeRegistered.ContainsKey(account.ICAO_ID))
            {
                UsersToBeRegistered.Remove(account.ICAO_ID);
                RaisePropertyChanged(()=>UsersToBeRegistered);
            }
        }

        public EUser LastUserAddedToBeRegistered { get; set; } 

        /// <summary>
        /// Only the first user per account ICAO_ID is kept, and later adds for the same account are
        /// ignored; user.CurrentAccount must be set.
        /// </summary>
        public void AddUserToBeRegistered(EUser user)
        {
            if (!UsersToBeRegistered.ContainsKey(user.CurrentAccount.ICAO_ID))
            {
                UsersToBeRegistered.Add(user.CurrentAccount.ICAO_ID, user);
                RaisePropertyChanged(() => UsersToBeRegistered);
            }
        }

        public void RemoveUserToBeRegistered(EUser user)
        {
            if (UsersToBeRegistered.ContainsKey(user.CurrentAccount.ICAO_ID))
            {
                UsersToBeRegistered.Remove(user.CurrentAccount.ICAO_ID);
                RaisePropertyChanged(() => UsersToBeRegistered);
            }
        }

        /// <summary>
        /// Reads the accounts fresh from the registry on every call. Each registry key name is the
        /// numeric account id, so a non-numeric key name makes Int64.Parse throw. The alternate
        /// filing and auto upload flags are not read here.
        /// </summary>
        public List<IAccount> GetRegisteredAccounts()
        {
            List<IAccount> registeredAccounts = new List<IAccount>();
            foreach (FSettingsTree account in regAdapter.GetAccountsFromRegistry())
            {
                EAccount accountEntity = new EAccount();
                accountEntity.ICAO_ID = account.GetValue("ICAO_ID", "");
                accountEntity.Name = account.GetValue("Name", "");                
                accountEntity.Path = account.GetValue("Path", "");
                accountEntity.AccountId = Int64.Parse(account.Name);
                registeredAccounts.Add(accountEntity);
            }
            return registeredAccounts;
        }

        /// <summary>
        /// Scans the subfolders of folder whose names are exactly three characters long and that
        /// contain AccountInfo.xml. A null or empty folder gives an empty list, while a folder that
        /// does not exist makes Directory.GetDirectories throw.
        /// </summary>
        public List<EAccount> GetInstalledAccounts(string folder, bool ignoreRegisteredAccounts)
        {
            if (!String.IsNullOrEmpty(folder))
            {
                List<EAccount> installedAccounts = new List<EAccount>();
                // The folder name is compared with ICAO_ID keys further down, so each folder name
                // stands for an account's ICAO id.
                string[] directories = Directory.GetDirectories(folder).Where(e => Path.GetFileName(e).Length == 3).ToArray();

                // When true, every readable account in the folder is returned; otherwise, folders
                // whose name matches a registered ICAO_ID are skipped.
                if (ignoreRegisteredAccounts)
                {
                    foreach (string directory in directories)
                    {
                        string path = Path.Combine(directory, AccountInfoXmlName);
                        if (File.Exists(path))
                        {
                            EAccount account = CreateAccountFromConfig(path);
                            // An unreadable AccountInfo.xml yields null and is left out of the
                            // result.
                            if (account != null)
                            {
                                installedAccounts.Add(account);
                            }
                        }
                    }
                }
                else
                {

                    foreach (string directory in directories)
                    {
                        string path = Path.Combine(directory, AccountInfoXmlName);
                        if (File.Exists(path) &&
                            !registeredAccounts.ContainsKey(Path.GetFileName(directory)))
                        {
                            EAccount account = CreateAccountFromConfig(path);
                            if (account != null)
                            {
                                installedAccounts.Add(account);
                            }
                        }
                    }
                }
                return installedAccounts;
            }

            else
            {
                return new List<EAccount>();
            }
        }

        /// <summary>
        /// Collects accounts that have no user in registeredUsers, taking pending accounts first
        /// and registered accounts second. Both are keyed by ICAO_ID, so a pending account wins
        /// when it shares an id with a registered one.
        /// </summary>
        public ObservableCollection<EAccount> GetAccountsWithNoUsers()
        {
            Dictionary<string, EAccount> accountsWithNoUsers = new Dictionary<string, EAccount>();
            foreach (EAccount unregisteredAccount in AccountsToBeRegistered)
            {
                if (!registeredUsers.ContainsKey(unregisteredAccount.AccountId)
                    && !accountsWithNoUsers.ContainsKey(unregisteredAccount.ICAO_ID))
                {
                    accountsWithNoUsers[unregisteredAccount.ICAO_ID] = unregisteredAccount;
                }
            }

            foreach (EAccount registeredAccount in registeredAccounts.Values)
            {
                if (!registeredUsers.ContainsKey(registeredAccount.AccountId)
                    && !accountsWithNoUsers.ContainsKey(registeredAccount.ICAO_ID))
                {
                    accountsWithNoUsers[registeredAccount.ICAO_ID] = registeredAccount;
                }
            }            

            return new ObservableCollection<EAccount>(accountsWithNoUsers.Values);
        }

        /// <summary>
        /// Lists registered accounts first and pending ones after them, with no duplicate check, so
        /// an account in both sets appears twice.
        /// </summary>
        public ObservableCollection<EAccount> GetAllAccounts()
        {
            ObservableCollection<EAccount> allAccounts
                    = new ObservableCollection<EAccount>(registeredAccounts.Values);
            if (AccountsToBeRegistered != null)
            {
                foreach (EAccount account in AccountsToBeRegistered)
                {
                    allAccounts.Add(account);
                }
            }            

            return allAccounts;
        }

        /// <summary>
        /// Builds users from the registry, keyed by registry key name. The password is not read
        /// from the registry but generated at random.
        /// </summary>
        public Dictionary<string, EUser> GetRegisteredUsers()
        {
            Dictionary<string, EUser> registeredUsers = new Dictionary<string, EUser>();
            List<FSettingsTree> usersFromRegistry = regAdapter.GetUsersFromRegistry();
            List<IAccount> registeredAccounts = GetRegisteredAccounts();
            foreach (FSettingsTree user in usersFromRegistry)
            {
                EUser userEntity = new EUser();
                userEntity.UserName = new EUserName(user.GetValue("UserName", ""));
                string password = "";
                using (RandomNumberGenerator rdn = RandomNumberGenerator.Create())
                {
                    // The upper bound is exclusive, so the length is 5 to 11 characters.
                    int length = NextRandom(rdn, 5, 12);
                    for (int i = 0; i < length; i++)
                    {
                        // Character codes run from 1 to 125 and can include control characters.
                        int j = NextRandom(rdn, 1, 126);
                        password += Convert.ToChar(j);
                    }
                }

                userEntity.Password = password;
                long currentAccountId;

                if (Int64.TryParse(user.GetValue("CurrentAccount", ""), out currentAccountId))
                {
                    // Takes the last registered account with the matching id. CurrentAccount stays
                    // unset when the value does not parse, and it is null when no account matches.
                    userEntity.CurrentAccount
                        = registeredAccounts.LastOrDefault(e => e.AccountId == currentAccountId);
                    
                }

                registeredUsers[user.Name] = userEntity;
            }

            return registeredUsers;
        }

        /// <summary>
        /// Maps four random bytes into [minValue, maxValue) by modulo; for example, min 5, max 12
        /// and a raw value of 100 give 5 + 100 % 7 = 7. maxValue must be greater than minValue,
        /// because equal bounds divide by zero.
        /// </summary>
        private static int NextRandom(RandomNumberGenerator rng, int minValue, int maxValue)
        {
            byte[] bytes = new byte[4];
            rng.GetBytes(bytes);
            uint value = BitConverter.ToUInt32(bytes, 0);
            return minValue + (int)(value % (uint)(maxValue - minValue));
        }

        /// <summary>
        /// Returns Status true with an empty Message on success. Any exception inside the try sets
        /// Status to false, so steps that ran before the failure stay applied.
        /// </summary>
        public Result CommitChanges(CommitChangeType typeOfCommit = CommitChangeType.Default)
        {
            Result commitResult = new Result { Status = true, Message = string.Empty }; //send empty message on default success
            var newAccounts = new List<IAccount>();
            try
            {
                // The shared folder is set first, so the folder copies and the saved settings
                // below use it.
                domainSettings.SharedDataPath = SharedDataFolder;
                ICollection<IAccount> existingAccounts = domainSettings.GetInstalledAccounts();
                ICollection<IUser> existingUsers = domainSettings.GetAllInstalledUsers();
                // Lists accounts already present in the shared folder, whether registered or not,
                // so their files are not copied again.
                List<EAccount> sharedFolderAccounts = GetInstalledAccounts(SharedDataFolder, true);
                foreach (EAccount account in AccountsToBeRegistered)
                {
                    if (sharedFolderAccounts.All(e => e.ICAO_ID != account.ICAO_ID))
                    {
                        domainSettings.AddAccountToSharedFolder(account, SharedDataFolder, false);
                        domainSettings.GenerateAccountInfoXml(account);
                    }

                    // An account is registered only if every existing account differs from it in
                    // both ICAO_ID and Name. A match on either field skips it: for example, a new
                    // XYZ named Alpha is skipped if ABC named Alpha already exists.
                    if (existingAccounts.All(e => e.ICAO_ID != account.ICAO_ID && e.Name != account.Name))
                    {
                        //add the account into the registry
                        AddAccountToRegistry(account);
                        // newAccounts is filled only for OnlyNewAccounts. For AsAdministrator it
                        // stays empty, so the elevated update falls back to the leaves of all
                        // accounts.
                        if (typeOfCommit == CommitChangeType.OnlyNewAccounts)
                        {
                            newAccounts.Add(account);
                        }
                    }
                }

                //add the users if there are some
                foreach (var user in UsersToBeRegistered)
                {
                    // Uses the same rule as accounts: a user is added only if every existing user
                    // differs in both user name and current account id.
                    if (existingUsers.All(e => e.UserName.UserName != user.Value.UserName.UserName 
                        && e.CurrentAccount.AccountId != user.Value.CurrentAccount.AccountId))
                    {
                        domainSettings.AddUser(user.Value);
                    }
                }

                // Running as administrator, the settings and users are written directly, and the
                // account with the lowest id becomes the current account.
                if (IsUserAdministrator())
                {
                    domainSettings.SaveInstallRootSettings();
                    domainSettings.UpdateRegistryUsers();
                    existingAccounts = domainSettings.GetInstalledAccounts().
                        OrderBy(e => e.AccountId).ToList();
                    if (existingAccounts.Count > 0)
                    {
                        //We need to make sure that the current account is set or not
                        domainSettings.SetCurrentAccount(existingAccounts.First());
                    }
                }
                else
                {
                    // For Default, nothing is written through elevation; only the users update
                    // below runs.
                    switch (typeOfCommit)
                    {
                        case CommitChangeType.AsAdministrator:
                        {
                            UpdateRegistryDataAsAdministrator(newAccounts);
                            break;
                        }
                        case CommitChangeType.OnlyNewAccounts:
                        {
                            if (newAccounts.Count > 0)
                            {
                                UpdateRegistryDataAsAdministrator(newAccounts);
                            }

                            break;
                        }
                    }

                    domainSettings.UpdateOnlyUsers();
                }

                
                // The user with the lowest Id becomes the current user after every successful
                // commit.
                existingUsers
                    = domainSettings.GetAllInstalledUsers().OrderBy(e => e.Id).ToList();
                if (existingUsers.Count > 0)
                {
                    domainSettings.SetCurrentUser(existingUsers.First());
                }
            }

            catch(Exception ex)
            {
                // Default logs the error and shows a message box, while the other types leave
                // reporting to the caller through Message.
                if (typeOfCommit == CommitChangeType.Default)
                {
                    s_Log.CriticalError(@"Failed to create users and accounts. Please check the registry and the shared data folder.", ex);
                    MessageBox.Show(
                        @"Failed to create some users and accounts. Please check the registry and the shared data folder.",
                        "Error",
                        MessageBoxButton.OK, MessageBoxImage.Error);

                }
                else
                {
                    commitResult.Message = ex.Message;
                }

                commitResult.Status = false;
            }

            return commitResult;
        }

        /// <summary>
        /// Builds a single argument string from the install root leaf, then the account leaves,
        /// then the current account leaf. The account leaves come from the given new accounts, or
        /// from all accounts when the list is empty. A failed elevated write throws with its
        /// message, which CommitChanges catches.
        /// </summary>
        private void UpdateRegistryDataAsAdministrator(List<IAccount> listOfNewAccounts)
        {
            string arguments = string.Empty;
            
            //first update the registry to save the shared data folder
            FSettingsLeaf namespaceToSaveInstallRootSettings = domainSettings.GetFSettingsLeafToSaveInstallRootSettings();
            // This is empty when the leaf is incomplete; later parts are still appended with a
            // leading space.
            arguments = GetRegistryUpdateString(namespaceToSaveInstallRootSettings);

            List<FSettingsLeaf> leavesToUpdate = new List<FSettingsLeaf>();

            if (listOfNewAccounts.Count > 0)
            {
                foreach (var account in listOfNewAccounts)
                {
                    foreach (FSettingsLeaf leaf in domainSettings.GetFSettingsLeafToUpdateAccountInRegistry(account))
                    {
                        leavesToUpdate.Add(leaf);
                    }
                }
            }
            else
            {
                leavesToUpdate = domainSettings.GetFSettingsLeafToUpdateOnlyAccounts();
            }

            foreach (FSettingsLeaf leaf in leavesToUpdate)
            {
                string leafString = GetRegistryUpdateString(leaf);
                if (!string.IsNullOrEmpty(leafString))
                {
                    arguments += " " + leafString;
                }
            }            

            List<IAccount> existingAccounts = domainSettings.GetInstalledAccounts().
                                                OrderBy(e => e.AccountId).ToList();

            //We need to make sure that the current account is set or not
            if (existingAccounts.Count > 0)
            {                
                FSettingsLeaf namespaceToSetCurrentAccount 
                       = domainSettings.GetFSettingsLeafToSetCurrentAccount(existingAccounts.First());
                string leafString = GetRegistryUpdateString(namespaceToSetCurrentAccount);
                if (!string.IsNullOrEmpty(leafString))
                {
                    arguments += " " + leafString;
                }
            }

            // Nothing is launched when no leaf produced a string.
            if (!string.IsNullOrEmpty(arguments))
            {
                RegistryDataResult result = RegistryUtility.WriteRegistryDataAsAdministrator(arguments);
                if (!result.Status)
                {
                    throw new Exception(result.Message);
                }
            }
        }

        /// <summary>
        /// Produces four quoted tokens: the key path (FullName up to its last backslash), the value
        /// name, the value as text and its CLR type name. For example, FullName A\B\Count holding
        /// the Int32 value 1 gives "A\B" "Count" "1" "System.Int32". Any missing part gives an
        /// empty string, and FullName must contain a backslash or Substring throws.
        /// </summary>
        private string GetRegistryUpdateString(FSettingsLeaf leaf)
        {
            string  retval = string.Empty;
            if (leaf != null && 
                !string.IsNullOrEmpty(leaf.FullName) &&
                !string.IsNullOrEmpty(leaf.Name) &&
                leaf.Value != null)
            {
                string leafPath = leaf.FullName.Substring(0, leaf.FullName.LastIndexOf('\\'));
                string typeofValue = leaf.Value.GetType().FullName;
                retval = string.Format("{0} {1} {2} {3}", QuoteArgument(leafPath), QuoteArgument(leaf.Name), 
                                    QuoteArgument(Convert.ToString(leaf.Value)), QuoteArgument(typeofValue));                
            }
            return retval;
        }

        /// <summary>
        /// Quotes following the Windows command-line parsing rules. Backslashes stay literal unless
        /// a quote follows: before an embedded quote they are doubled plus one escape, and trailing
        /// ones are doubled because the closing quote follows. For example, a\"b becomes "a\\\"b"
        /// and C:\dir\ becomes "C:\dir\\"; null becomes "".
        /// </summary>
        private static string QuoteArgument(string value)
        {
            StringBuilder builder = new StringBuilder("\"");
            int backslashes = 0;
            foreach (char c in value ?? string.Empty)
            {
                if (c == '\\')
                {
                    backslashes++;
                    continue;
                }

                if (c == '"')
                {
                    builder.Append('\\', backslashes * 2 + 1);
                }
                else
                {
                    builder.Append('\\', backslashes);
                }

                builder.Append(c);
                backslashes = 0;
            }

            builder.Append('\\', backslashes * 2);
            builder.Append('"');
            return builder.ToString();
        }

        /// <summary>
        /// The first call in a session asks the adapter for an id based on the account, and later
        /// calls count up from it: if the adapter returns 7, the next accounts get 8 and 9.
        /// </summary>
        private void AddAccountToRegistry(IAccount account)
        {
            if (accountId == -1) accountId = regAdapter.GetNewAccountId(account);
            else accountId++;

            domainSettings.AddAccountAt(account, accountId);
        }

        /// <summary>
        /// Reads the PPSAccount root's Id attribute and the first Name,
        /// EnableAlternateFilingAccount and ActiveAutoUploadAccount elements; the flags must parse
        /// with Convert.ToBoolean. Path is the folder that holds the file, and AccountId is not
        /// set. Any missing element or bad value is logged as a warning and returns null.
        /// </summary>
        private EAccount CreateAccountFromConfig(string pathToAccountConfig)
        {
            try
            {
                EAccount retval = new EAccount();
                XDocument doc = XDocument.Load(pathToAccountConfig);
                retval.ICAO_ID = doc.Element("PPSAccount").Attribute("Id").Value;                
                retval.Name = doc.Descendants("Name").First().Value;
                retval.EnableAlternateFilingAccount = Convert.ToBoolean(doc.Descendants("EnableAlternateFilingAccount").First().Value);
                retval.Path = Directory.GetParent(pathToAccountConfig).FullName;
                retval.IsActiveAutoUploadAccount = Convert.ToBoolean(doc.Descendants("ActiveAutoUploadAccount").First().Value);

                // The alternate account is read only when it is enabled, and its AccountId
                // attribute must parse as a long.
                if (retval.EnableAlternateFilingAccount)
                {
                    XElement alternateFilingAccount = doc.Descendants("AlternateFilingAccount").First();
                    EAccount alternateAccount = new EAccount();
                    alternateAccount.ICAO_ID = alternateFilingAccount.Attribute("Id").Value;
                    alternateAccount.AccountId = Int64.Parse(alternateFilingAccount.Attribute("AccountId").Value);
                    alternateAccount.Name = alternateFilingAccount.Element("Name").Value;
                    alternateAccount.Path = alternateFilingAccount.Element("Path").Value;
                    retval.AlternateFilingAccount = alternateAccount;
                }

                return retval;
            }
            catch (Exception ex)
            {
                s_Log.Warning(String.Format(@"Failed to create an EAccount from the xml: {0}", pathToAccountConfig), ex);
            }
            return null;
        }

        /// <summary>
        /// Replaces the adapter and the domain settings, then caches the accounts and users from
        /// the registry. The flags count as true only when stored as "1", and account key names
        /// must be numeric.
        /// </summary>
        private void InitializedRegisteredAccUsers()
        {
            regAdapter = new MRegistrySettingsAdapter();
            domainSettings = regAdapter.CreateUninitializedDomainSettings();
            
            registeredAccounts = new Dictionary<string, EAccount>();
            foreach (FSettingsTree account in regAdapter.GetAccountsFromRegistry())
            {
                EAccount accountEntity = new EAccount();
                accountEntity.ICAO_ID = account.GetValue("ICAO_ID", "");
                accountEntity.Path = account.GetValue("Path", "");
                accountEntity.Name = account.GetValue("Name", "");                
                accountEntity.EnableAlternateFilingAccount = account.GetValue("EnableAlternateFilingAccount", "") == "1";
                accountEntity.AccountId = Int64.Parse(account.Name);
                accountEntity.IsActiveAutoUploadAccount = account.GetValue("ActiveAutoUploadAccount", "") == "1";
                
                registeredAccounts[accountEntity.ICAO_ID] = accountEntity;
            }

            List<FSettingsTree> usersFromRegistry = regAdapter.GetUsersFromRegistry();
            registeredUsers = new Dictionary<long,string>();
            foreach (FSettingsTree user in usersFromRegistry)
            {
                long currentAccountId;
                if (Int64.TryParse(user.GetValue("CurrentAccount", ""), out currentAccountId))
                {
                    registeredUsers[currentAccountId] = user.GetValue("UserName", "");
                }
            }
        }

        /// <summary>
        /// Checks whether the current Windows identity is in the built-in Administrators role, and
        /// returns false on any exception. The check uses the running process token, so a
        /// non-elevated process gives false.
        /// </summary>
        public bool IsUserAdministrator()
        {
            //bool value to hold our return value
            bool isAdmin;
            try
            {
                //get the currently logged in user
                WindowsIdentity user = WindowsIdentity.GetCurrent();                
                WindowsPrincipal principal = new WindowsPrincipal(user);                
                isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException ex) 
            { 
                isAdmin = false; 
            }
            catch (Exception ex) 
            { 
                isAdmin = false; 
            }
            return isAdmin;
        }
    }
}
