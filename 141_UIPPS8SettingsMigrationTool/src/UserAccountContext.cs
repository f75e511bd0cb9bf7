/*
 * Holds, as a process-wide singleton view model, the accounts and users a migration wizard will
 * add, next to the accounts and users already in the registry. Construction and
 * ResetUserAccountContext both read the registry through a fresh adapter, filling lookup tables
 * that the query methods use. Accounts are read either from the registry or from AccountInfo.xml
 * files in three-letter subfolders of a shared data folder. CommitChanges then writes the pending
 * accounts and users to the shared folder and the registry, directly when the process runs as
 * administrator or otherwise through one elevated call carrying a quoted argument string.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using PPS8Wizards;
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

namespace UI.PPS8SettingsMigrationTool
{
    /// <summary>
    /// Binds to the UI through the change notifications raised by the setters and the add and
    /// remove methods.
    /// </summary>
    public class UserAccountContext : ViewModelBase
    {
        /// <summary>
        /// Chooses how CommitChanges acts when the process is not an administrator, and whether
        /// failures show a message box or are returned.
        /// </summary>
        public enum CommitChangeType
        {
            Default,
            AsAdministrator,
            OnlyNewAccounts
        }

        // Accounts registered in the registry
        private MRegistrySettingsAdapter regAdapter;
        /// <summary>
        /// Replaced on every initialization with settings from the adapter; every registry write in
        /// this class goes through it.
        /// </summary>
        private EDomainSettings domainSettings;
        /// <summary>
        /// Keyed by ICAO_ID; if two registry accounts share an ICAO_ID, the one read later replaces
        /// the earlier.
        /// </summary>
        private Dictionary<string, EAccount> registeredAccounts;
        // Users registered in the registry
        private Dictionary<long, string> registeredUsers;
        // Accounts that will be registered
        private ObservableCollection<EAccount> unregisteredAccounts;
        // Users that will be registered into the registry based on unregistered accounts
        private Dictionary<string, EUser> usersToBeRegistered;
        
        private string sharedDataFolderPath;
        private string defaultConfigDir;
        /// <summary>
        /// Id for the next new registry account; -1 means none has been given out yet since the
        /// last initialization.
        /// </summary>
        private long accountId = -1;

        private const string AccountInfoXmlName = "AccountInfo.xml";
        private const string DefaultConfigFolderName = "PPS Default Config";

        private static object syncLock = new object();
        /// <summary>
        /// Volatile so the double-checked lock in Instance never hands out a half-built instance.
        /// </summary>
        private static volatile UserAccountContext instance = null;

        /// <summary>
        /// Shared cryptographic generator used only by NextSecureInt.
        /// </summary>
        private static readonly RandomNumberGenerator s_PasswordRng = RandomNumberGenerator.Create();

        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(UserAccountContext));

        public bool HasCommittedChanges { get; set; }

        public ObservableCollection<EAccount> AccountsToBeRegistered
        {
            get => this.unregisteredAccounts;
            set
            {
                this.unregisteredAccounts = value;
                RaisePropertyChanged(() => AccountsToBeRegistered);
            }
        }

        public Dictionary<string,EUser> UsersToBeRegistered
        {
            get => this.usersToBeRegistered;
            set
            {
                this.usersToBeRegistered = value;
                RaisePropertyChanged(() => UsersToBeRegistered);
            }
        }

        private UserAccountContext()
        {
            InitUserAccountContext();
        }

        private void InitUserAccountContext()
        {
            // The collections are replaced, not cleared, so a reset also drops references that
            // bindings hold to the old ones.
            this.AccountsToBeRegistered = new ObservableCollection<EAccount>();
            this.UsersToBeRegistered = new Dictionary<string, EUser>();

            // Must run before the next line, because it is what assigns domainSettings.
            this.InitializedRegisteredAccUsers();
            this.defaultConfigDir = this.domainSettings.FlightPlanningProgramDir.DirectoryInfo.Parent.FullName;
            // For example, a program dir of X\Bin gives X\System\PPS Default Config.
            this.defaultConfigDir = Path.Combine(this.defaultConfigDir, "System", DefaultConfigFolderName);
        }

        public static UserAccountContext Instance
        {
            get
            {
                // Lock-free fast path once the instance exists; the second check inside the lock
                // stops two threads from both constructing it.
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

        public void ResetUserAccountContext()
        {
            lock (syncLock)
            {
                // Resetting the id makes the next AddAccountToRegistry ask the adapter for a fresh
                // starting id.
                this.accountId = -1;
                InitUserAccountContext();
            }
        }

        public string SharedDataFolder
        {
            get => this.sharedDataFolderPath;
            set
            {
                this.sharedDataFolderPath = value;
                RaisePropertyChanged(()=>SharedDataFolder);
            }
        }

        public string GetRegisteredSharedFolder()
        {
            // Returns an empty string rather than null when no shared path is set.
            return domainSettings.SharedDataPath == null ? "" : domainSettings.SharedDataPath.Path;
        }

        public void AddAccountToBeRegistered(EAccount account)
        {
            AccountsToBeRegistered.Add(account);
            RaisePropertyChanged(() => AccountsToBeRegistered);
        }

        public void RemoveAccountToBeRegistered(EAccount account)
        {
            AccountsToBeRegistered.Remove(account);
            RaisePropertyChanged(()=>AccountsToBeRegistered);

            // Pending users are keyed by their current account's ICAO_ID, so dropping an account
            // also drops the user tied to it.
            if (UsersToBeRegistered.ContainsKey(account.ICAO_ID))
            {
                UsersToBeRegistered.Remove(account.ICAO_ID);
                RaisePropertyChanged(() => UsersToBeRegistered);
            }
        }

        public EUser LastUserAddedToBeRegistered { get; set; }

        public void AddUserToBeRegistered(EUser user)
        {
            // Only one pending user per account ICAO_ID; a second user for the same account is
            // silently ignored. CurrentAccount must not be null.
            if (!UsersToBeRegistered.ContainsKey(user.CurrentAccount.ICAO_ID))
            {
                UsersToBeRegistered.Add(user.CurrentAccount.ICAO_ID, user);
                RaisePropertyChanged(()=>UsersToBeRegistered);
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
        /// Reads the registry again on every call instead of using the tables cached at
        /// initialization.
        /// </summary>
        public List<IAccount> GetRegisteredAccounts()
        {
            List<IAccount> accounts = new List<IAccount>();
            List<FSettingsTree> accountSettings = regAdapter.GetAccountsFromRegistry();

            foreach (FSettingsTree account in accountSettings)
            {
                EAccount eAccount = new EAccount();
                eAccount.ICAO_ID = account.GetValue("ICAO_ID", "");
                eAccount.Name = account.GetValue("Name", "");
                eAccount.Path = account.GetValue("Path", "");
                // Each registry key name is its numeric account id; a key that is not a number
                // makes long.Parse throw.
                eAccount.AccountId = long.Parse(account.Name);
                accounts.Add(eAccount);
            }

            return accounts;
        }

        public List<EAccount> GetInstalledAccounts(string folder, bool ignoreRegisteredAccounts)
        {
            if (!string.IsNullOrEmpty(folder))
            {
                List<EAccount> accounts = new List<EAccount>();
                // Only subfolders whose names are exactly three characters are treated as account
                // folders; Directory.GetDirectories throws if the folder does not exist.
                IEnumerable<string> directories = Directory.GetDirectories(folder).Where(e => Path.GetFileName(e).Length == 3);

                // When true, every folder with an AccountInfo.xml is returned; when false, folders
                // whose names match an ICAO_ID already in the registry are skipped.
                if (ignoreRegisteredAccounts)
                {
                    foreach (string directory in directories)
                    {
                        string pathToConfig = Path.Combine(directory, AccountInfoXmlName);
                        if (File.Exists(pathToConfig))
                        {
                            EAccount account = CreateAccountFromConfig(pathToConfig);
                            // A folder with an unreadable or incomplete XML file yields null and
                            // is left out, not thrown.
                            if (account != null)
                                accounts.Add(account);
                        }
                    }
                }
                else
                {
                    foreach (string directory in directories)
                    {
                        string pathToConfig = Path.Combine(directory, AccountInfoXmlName);
                        if (File.Exists(pathToConfig) && !registeredAccounts.ContainsKey(Path.GetFileName(directory)))
                        {
                            EAccount account = CreateAccountFromConfig(pathToConfig);
                            if (account != null)
                                accounts.Add(account);
                        }
                    }
                }

                return accounts;
            }

            return new List<EAccount>();
        }

        /// <summary>
        /// Returns accounts that are not the current account of any registered user. Pending
        /// accounts are checked first, so when a pending and a registered account share an ICAO_ID,
        /// the pending one is kept.
        /// </summary>
        public ObservableCollection<EAccount> GetAccountsWithNoUsers()
        {
            // To avoid duplicates
            Dictionary<string, EAccount> accountList = new Dictionary<string, EAccount>();
            foreach (var account in AccountsToBeRegistered)
            {
                // registeredUsers is keyed by account id, so this asks whether any registered user
                // has this account as current.
                if (!registeredUsers.ContainsKey(account.AccountId))
                {
                    if (!accountList.ContainsKey(account.ICAO_ID))
                        accountList[account.ICAO_ID] = account;
                }
            }

            foreach (var account in registeredAccounts.Values)
            {
                if (!registeredUsers.ContainsKey(account.AccountId))
                {
                    if (!accountList.ContainsKey(account.ICAO_ID))
                        accountList[account.ICAO_ID] = account;
                }

            }

            return new ObservableCollection<EAccount>(accountList.Values);
        }

        public ObservableCollection<EAccount> GetAllAccounts()
        {
            // Unlike GetAccountsWithNoUsers, this keeps duplicates: registered accounts come
            // first, then every pending one.
            ObservableCollection<EAccount> collection = new ObservableCollection<EAccount>(this.registeredAccounts.Values);

            if (AccountsToBeRegistered != null)
            {
                foreach (var account in AccountsToBeRegistered)
                    collection.Add(account);
            }

            return collection;
        }

        public Dictionary<string, EUser> GetRegisteredUsers()
        {
            Dictionary<string, EUser> users = new Dictionary<string, EUser>();
            List<FSettingsTree> userSettings = regAdapter.GetUsersFromRegistry();
            // Accounts are read once before the loop so each user's current account can be matched
            // by id.
            List<IAccount> accounts = GetRegisteredAccounts();

            foreach (FSettingsTree user in userSettings)
            {
                long currentAccountId;
                EUser eUser = new EUser();
                eUser.UserName = new EUserName(user.GetValue("UserName", ""));
                string pass = "";
                // Each user gets a fresh random password 5 to 11 characters long, with character
                // codes 1 to 125; it is not read from the registry.
                int length = NextSecureInt(5, 12);
                for (int i = 0; i < length; i++)
                { 
                    int randInt = NextSecureInt(1, 126);
                    pass = pass + Convert.ToChar(randInt);
                }
                eUser.Password = pass;
                if(long.TryParse(user.GetValue("CurrentAccount", ""), out currentAccountId))
                   eUser.CurrentAccount = accounts.LastOrDefault(e => e.AccountId == currentAccountId);

                // Keyed by the registry key name of the user, so a repeated name replaces the
                // earlier entry.
                users[user.Name] = eUser;
            }

            return users;
        }

        /// <summary>
        /// Returns a value from minValue up to maxValue - 1; maxValue must be greater than
        /// minValue, or the modulo divides by zero.
        /// </summary>
        private static int NextSecureInt(int minValue, int maxValue)
        {
            byte[] buffer = new byte[4];
            s_PasswordRng.GetBytes(buffer);
            uint value = BitConverter.ToUInt32(buffer, 0);
            // For example, with (5, 12) the range width is 7, so a random value of 23 gives 5 + 23
            // % 7 = 7.
            return minValue + (int)(value % (uint)(maxValue - minValue));
        }

        public Result CommitChanges(CommitChangeType typeOfCommit = CommitChangeType.Default)
        {
            Result result = new Result() {Status = true, Message = string.Empty};
            List<IAccount> accountsToBeRegistered = new List<IAccount>();
            try
            {
                // The shared path is set before anything else, because the installed accounts and
                // users read below depend on it.
                domainSettings.SharedDataPath = SharedDataFolder;
                // These snapshots are taken before any change, so accounts and users added in this
                // call are not compared against each other.
                ICollection<IAccount> accountFoundation = domainSettings.GetInstalledAccounts();
                ICollection<IUser> userFoundation = domainSettings.GetAllInstalledUsers();
                var installedAccounts = GetInstalledAccounts(SharedDataFolder, true);

                foreach (var account in AccountsToBeRegistered)
                {
                    // Copies the account into the shared folder and writes its AccountInfo.xml
                    // only when no three-letter folder there already holds that ICAO_ID.
                    if (installedAccounts.All(e => e.ICAO_ID != account.ICAO_ID))
                    {
                        domainSettings.AddAccountToSharedFolder(account, SharedDataFolder, false);
                        domainSettings.GenerateAccountInfoXml(account);
                    }

                    // Registers the account only when no installed account shares either its
                    // ICAO_ID or its Name.
                    if (accountFoundation.All(e => e.ICAO_ID != account.ICAO_ID && e.Name != account.Name))
                    {
                        AddAccountToRegistry(account);
                        // The new-account list is filled only for OnlyNewAccounts; for
                        // AsAdministrator it stays empty, which makes the elevated update write
                        // every account.
                        if(typeOfCommit == CommitChangeType.OnlyNewAccounts)
                            accountsToBeRegistered.Add(account);
                    }
                }

                foreach (var user in UsersToBeRegistered)
                {
                    // Adds the user only when no installed user has the same user name or the same
                    // current account id.
                    if (userFoundation.All(e => e.UserName.UserName != user.Value.UserName.UserName && e.CurrentAccount.AccountId != user.Value.CurrentAccount.AccountId))
                        domainSettings.AddUser(user.Value);
                }

                if (IsUserAdministrator())
                {
                    domainSettings.SaveInstallRootSettings();
                    domainSettings.UpdateRegistryUsers();
                    // The account with the lowest id becomes the current account.
                    accountFoundation = domainSettings.GetInstalledAccounts().OrderBy(e => e.AccountId).ToList();
                    if(accountFoundation.Count > 0)
                        domainSettings.SetCurrentAccount(accountFoundation.First());
                }
                else
                {
                    // With Default and no admin rights, no elevated write is made; only the user
                    // data below is updated.
                    switch (typeOfCommit)
                    {
                        case CommitChangeType.AsAdministrator:
                            UpdateRegistryDataAsAdministrator(accountsToBeRegistered);
                            break;
                        case CommitChangeType.OnlyNewAccounts:
                            if (accountsToBeRegistered.Count > 0)
                                UpdateRegistryDataAsAdministrator(accountsToBeRegistered);
                            break;
                    }

                    domainSettings.UpdateOnlyUsers();
                }

                // Runs on both paths: the installed user with the lowest Id becomes the current
                // user.
                userFoundation = domainSettings.GetAllInstalledUsers().OrderBy(e => e.Id).ToList();
                if(userFoundation.Count > 0)
                    domainSettings.SetCurrentUser(userFoundation.First());
            }
            catch (Exception e)
            {
                // Default commits report failures through the log and a message box; other types
                // return the exception message to the caller instead.
                if (typeOfCommit == CommitChangeType.Default)
                {
                    s_Log.CriticalError(
                        $"Failed to create users and accounts. Please check the registry and the shared data folder.",
                        e);

                    System.Windows.MessageBox.Show("Failed to create some users and accounts. Please check the registry and the shared data folder.", "Error", System.Windows.MessageBoxButton.OK,
                        System.Windows.MessageBoxImage.Error);
                }
                else
                {
                    result.Message = e.Message;
                }
                result.Status = false;
            }
            return result;
        }

        /// <summary>
        /// Gathers the root settings, the account settings and the current-account setting into one
        /// string of quoted groups, each holding a path, name, value and type, and writes them in
        /// one elevated call. A failed write throws, and CommitChanges catches it.
        /// </summary>
        private void UpdateRegistryDataAsAdministrator(List<IAccount> listOfNewAccounts)
        {
            string regData = string.Empty;

            FSettingsLeaf rootSettings = domainSettings.GetFSettingsLeafToSaveInstallRootSettings();

            // We force to update the root into the registry
            regData = GetRegistryUpdateString(rootSettings);

            // With no new accounts given, every account is written.
            List<FSettingsLeaf> accountLeaves = new List<FSettingsLeaf>();

            if (listOfNewAccounts.Count > 0)
            {
                foreach (var account in listOfNewAccounts)
                {
                    var accountLeafList = domainSettings.GetFSettingsLeafToUpdateAccountInRegistry(account);
                    foreach (var accountLeaf in accountLeafList)
                    {
                        accountLeaves.Add(accountLeaf);
                    }
                }
            }
            else
            {
                // Otherwise we'll migrate ALL accounts
                accountLeaves = domainSettings.GetFSettingsLeafToUpdateOnlyAccounts();
            }

            foreach (FSettingsLeaf accountLeaf in accountLeaves)
            {
                var tempLeafString = GetRegistryUpdateString(accountLeaf);
                // Leaves that produce no string are skipped, so no stray separators are added.
                if (!string.IsNullOrEmpty(tempLeafString))
                    regData += " " + tempLeafString;
            }

            List<IAccount> accountFoundation = new List<IAccount>();
            accountFoundation = domainSettings.GetInstalledAccounts().OrderBy(e => e.AccountId).ToList();
            if (accountFoundation.Count > 0)
            {
                rootSettings = domainSettings.GetFSettingsLeafToSetCurrentAccount(accountFoundation.First());
                var tempLeafString = GetRegistryUpdateString(rootSettings);
                if (!string.IsNullOrEmpty(tempLeafString))
                    regData += " " + tempLeafString;
            }

            if (!string.IsNullOrEmpty(regData))
            {
                var resultAdmin = RegistryUtility.WriteRegistryDataAsAdministrator(regData);
                if (!resultAdmin.Status)
                {
                    // Turns a failed elevated write into an exception so CommitChanges reports it
                    // like any other failure.
                    throw new Exception(resultAdmin.Message);
                }
            }
        }

        /// <summary>
        /// Builds one group of four quoted arguments: the key path, the value name, the value as
        /// text, and the full .NET type name of the value. Returns empty if the leaf or any of
        /// those parts is missing.
        /// </summary>
        private string GetRegistryUpdateString(FSettingsLeaf leaf)
        {
            string result = string.Empty;

            if (leaf != null && !string.IsNullOrEmpty(leaf.FullName) &&
                !string.IsNullOrEmpty(leaf.Name) && leaf.Value != null)
            {
                // Removes the last path segment: a FullName of A\B\Leaf gives A\B. A FullName with
                // no backslash makes Substring throw.
                var treePath = leaf.FullName.Substring(0, leaf.FullName.LastIndexOf('\\'));
                var dataType = leaf.Value.GetType().FullName;
                result = $"{QuoteArgument(treePath)} {QuoteArgument(leaf.Name)} {QuoteArgument(Convert.ToString(leaf.Value))} {QuoteArgument(dataType)}";
            }

            return result;
        }

        /// <summary>
        /// Quotes one argument by Windows command-line rules: backslashes stay literal unless they
        /// come before a quote or the closing quote, where they are doubled.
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

                // A quote is escaped by doubling the backslashes before it and adding one more:
                // a"b becomes "a\"b".
                if (c == '"')
                    builder.Append('\\', backslashes * 2 + 1);
                else
                    builder.Append('\\', backslashes);

                builder.Append(c);
                backslashes = 0;
            }

            // Trailing backslashes are doubled so they do not escape the closing quote: C:\dir\
            // becomes "C:\dir\\"; null becomes "".
            builder.Append('\\', backslashes * 2);
            builder.Append('"');
            return builder.ToString();
        }

        /// <summary>
        /// The first account registered after a reset takes the id the adapter gives; each later
        /// one gets the previous id plus one, without asking the registry again.
        /// </summary>
        private void AddAccountToRegistry(IAccount account)
        {
            if (this.accountId == -1)
                this.accountId = regAdapter.GetNewAccountId(account);
            else
                this.accountId++;
            
            domainSettings.AddAccountAt(account, this.accountId);
        }

        /// <summary>
        /// Reads an AccountInfo.xml with a PPSAccount root carrying an Id attribute and Name,
        /// EnableAlternateFilingAccount and ActiveAutoUploadAccount elements. Any missing element
        /// or bad value is logged as a warning and gives null.
        /// </summary>
        private EAccount CreateAccountFromConfig(string pathToAccountConfig)
        {
            try
            {
                EAccount result = new EAccount();
                XDocument xDoc = XDocument.Load(pathToAccountConfig);
                result.ICAO_ID = xDoc.Element("PPSAccount").Attribute("Id").Value;
                result.Name = xDoc.Descendants("Name").First().Value;
                // Convert.ToBoolean accepts only "True" or "False" in any case here, not the "1"
                // used by the registry flags.
                result.EnableAlternateFilingAccount = Convert.ToBoolean(xDoc.Descendants("EnableAlternateFilingAccount").First().Value);
                // The account path is the folder that holds the XML file.
                result.Path = Directory.GetParent(pathToAccountConfig).FullName;
                result.IsActiveAutoUploadAccount= Convert.ToBoolean(xDoc.Descendants("ActiveAutoUploadAccount").First().Value);

                if (result.EnableAlternateFilingAccount)
                {
                    // An alternate account is read only when its flag is set; it must then have Id
                    // and AccountId attributes and Name and Path elements.
                    var alternateAccount = xDoc.Descendants("AlternateFilingAccount").First();
                    EAccount altAccount = new EAccount();
                    altAccount.ICAO_ID = alternateAccount.Attribute("Id").Value;
                    altAccount.AccountId = long.Parse(alternateAccount.Attribute("AccountId").Value);
                    altAccount.Name = alternateAccount.Element("Name").Value;
                    altAccount.Path = alternateAccount.Element("Path").Value;
                    result.AlternateFilingAccount = altAccount;
                }

                return result;
            }
            catch (Exception e)
            {
                s_Log.Warning($"Failed to create an EAccount from the xml: {pathToAccountConfig}", e);
            }

            return null;
        }

        /// <summary>
        /// Rebuilds the adapter and domain settings, then caches the registry accounts by ICAO_ID
        /// and the registry users by current account id.
        /// </summary>
        private void InitializedRegisteredAccUsers()
        {
            regAdapter = new MRegistrySettingsAdapter();
            domainSettings = regAdapter.CreateUninitializedDomainSettings();
            this.registeredAccounts = new Dictionary<string, EAccount>();
            List<FSettingsTree> accountSettings = regAdapter.GetAccountsFromRegistry();

            foreach (FSettingsTree account in accountSettings)
            {
                EAccount eAccount = new EAccount();
                eAccount.ICAO_ID = account.GetValue("ICAO_ID", "");
                eAccount.Path = account.GetValue("Path", "");
                eAccount.Name = account.GetValue("Name", "");
                // Registry flags count as true only when stored as "1".
                eAccount.EnableAlternateFilingAccount = account.GetValue("EnableAlternateFilingAccount", "") == "1";
                eAccount.AccountId = long.Parse(account.Name);
                eAccount.IsActiveAutoUploadAccount = account.GetValue("ActiveAutoUploadAccount", "") == "1";

                this.registeredAccounts[eAccount.ICAO_ID] = eAccount;
            }

            List<FSettingsTree> userSettings = regAdapter.GetUsersFromRegistry();
            this.registeredUsers = new Dictionary<long, string>();
            foreach (FSettingsTree user in userSettings)
            {
                // Users whose CurrentAccount is not a number are skipped; if two users share a
                // current account, the later user name wins.
                if (long.TryParse(user.GetValue("CurrentAccount", ""), out long currentAccount))
                    this.registeredUsers[currentAccount] = user.GetValue("UserName", "");
            }
        }

        /// <summary>
        /// Reports whether the current Windows identity is in the built-in Administrators role; any
        /// failure in the check counts as not an administrator.
        /// </summary>
        public bool IsUserAdministrator()
        {
            try
            {
                //get the currently logged in user
                System.Security.Principal.WindowsIdentity identity =
                    System.Security.Principal.WindowsIdentity.GetCurrent();

                System.Security.Principal.WindowsPrincipal principal = new System.Security.Principal.WindowsPrincipal(identity);

                return principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator);
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
