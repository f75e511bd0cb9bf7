/*
 * Keeps the installation's settings in memory, filled by the registry adapter through
 * SetPlatformVersion, AddAccount, AddAccountAt, AddUser, AddHKLMUser and the data-set Add methods.
 * Queries are then answered from that state. Accounts are kept by id, and the users and HKLM users
 * are kept as sorted sets per account object. The Update, Remove, Save and Set methods write
 * changes back by passing these maps or this object to the adapter. Folder properties build new
 * ASDirectory values on each read. Connection strings come from the NAV and border data-set
 * collections, and file names are parsed out of those strings. CorporateSettings is built once
 * from the CurrentUser at first access.
 */
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SelnoTix.Domain.Configurations
{
    /// <summary>
    /// The installation's settings as MRegistrySettingsAdapter reads them from the registry:
    /// platform version, folders, accounts and their users, NAV and border data sets, auto upload,
    /// live update proxy, SQL Server and AviationCloud settings. Changes go back to the registry
    /// through the same adapter. Folders: the account's shared data below SharedDataPath\ICAO,
    /// program data below %ProgramData%\SELNOTIX\PPS8, user data below the local and roaming
    /// profiles' SelnoTix\PPS8\ICAO.
    /// </summary>
    public class EDomainSettings : IDomainSettings
    {
        private readonly string r_VendorName;
        private readonly MRegistrySettingsAdapter r_Adapter;
        /// <summary>
        /// Accounts keyed by AccountId, so adding a second account with the same id replaces the
        /// first in this map.
        /// </summary>
        private readonly Dictionary<long, IAccount> m_Accounts = new Dictionary<long, IAccount>();
        /// <summary>
        /// Users per account object, ordered by the default comparer for IUser. A SortedSet treats
        /// two users that compare as equal as one element.
        /// </summary>
        private readonly Dictionary<IAccount, SortedSet<IUser>> m_Users = new Dictionary<IAccount, SortedSet<IUser>>();
        /// <summary>
        /// Kept apart from m_Users. AddAccount creates no entry here; add() creates the account's
        /// set on the first HKLM user.
        /// </summary>
        private readonly Dictionary<IAccount, SortedSet<IUser>> m_HKLMUsers = new Dictionary<IAccount, SortedSet<IUser>>();
        private readonly ENAVDataSets m_NAVDataSets = new ENAVDataSets();
        private readonly EBorderDataSets m_BorderDataSets = new EBorderDataSets();
        private readonly List<EBorderIntersectionDataSet> m_BorderIntersectionDataSets = new List<EBorderIntersectionDataSet>();
        private readonly UserSettingsResolver m_UserSettingsResolver = new UserSettingsResolver();
        /// <summary>
        /// Assigned only by the CorporateSettings getter and never reset, so a later change of
        /// CurrentUser does not rebuild it.
        /// </summary>
        private ICorporateSettings m_CorporateSettings;
        private IUser m_CurrentUser;
        private string m_PlatformVersion;

        /// <summary>
        /// These defaults hold until the adapter or a caller sets other values. The proxy and SQL
        /// Server settings start as fresh objects.
        /// </summary>
        public EDomainSettings(string vendorName, MRegistrySettingsAdapter adapter)
        {
            r_VendorName = vendorName;
            r_Adapter = adapter;
            AppName = "FlightPlanning";
            LiveUpdateProxySettings = new ELiveUpdateProxySettings();
            SqlServerSettings = new ESqlServerSettings();
            // Zero minutes before STD.
            AutoUploadLatestUploadTimeBeforeSTD = ASTime.Create<Minute>(0);
            InfoWarningBannerAutoTimeoutSeconds = 10;
        }

        #region Filled by the registry adapter
        /// <summary>
        /// Read-only here; the value changes only through SetPlatformVersion.
        /// </summary>
        public string PlatformVersion { get { return m_PlatformVersion; } }
        public string AppName { get; set; }

        public void SetPlatformVersion(string platformVersion)
        {
            m_PlatformVersion = platformVersion;
        }

        /// <summary>
        /// Account names compare without case.
        /// </summary>
        public bool AccountExists(string accountName)
        {
            // Scans all accounts. With a null name, only an account whose Name is also null
            // matches, because string.Equals treats two nulls as equal.
            return m_Accounts.Values.Any(a => string.Equals(a.Name, accountName, StringComparison.OrdinalIgnoreCase));
        }

        public void AddAccount(IAccount account)
        {
            // The indexer overwrites silently. The user set is created only the first time, so
            // users already listed for this account object are kept.
            m_Accounts[account.AccountId] = account;
            if (!m_Users.ContainsKey(account))
                m_Users.Add(account, new SortedSet<IUser>());
        }

        /// <summary>
        /// Adds the account under the given registry id.
        /// </summary>
        public void AddAccountAt(IAccount account, long accountId)
        {
            // Only an EAccount takes the given id. Any other IAccount keeps its own AccountId and
            // is stored under that one.
            if (account is EAccount entity)
                entity.AccountId = accountId;
            AddAccount(account);
        }

        public void AddNAV2DataSet(INAVDataSet dataSet)
        {
            m_NAVDataSets.Add(dataSet);
        }

        public void AddBorderDataSet(IBorderDataSet dataSet)
        {
            m_BorderDataSets.Add(dataSet);
        }

        public void AddBorderInterSectionDataSet(EBorderIntersectionDataSet dataSet)
        {
            m_BorderIntersectionDataSets.Add(dataSet);
        }
        #endregion

        #region Folders
        public string GetGlobalLocationAddress()
        {
            // Null while SharedDataPath is unset.
            return SharedDataPath == null ? null : SharedDataPath.Path;
        }

        public ASDirectory ProgramFilesPath
        {
            // The running application domain's base folder, which is where the installation's
            // programs are looked up.
            get { return new ASDirectory(AppDomain.CurrentDomain.BaseDirectory); }
        }

        public ASDirectory ProgramDataPath
        {
            // For example CommonApplicationData\<vendor>\PPS8. It is built from r_VendorName on
            // each read.
            get { return new ASDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), r_VendorName, "PPS8")); }
        }

        public ASDirectory SharedDataPath { get; set; }
        public ASDirectory FlightPlanningProgramDir { get { return GetProgramFilesDir(PPSPrograms.PPS8); } }
        public ASDirectory TempCommunicationsFolder { get { return new ASDirectory(GetUserTempDir(), "Communications", true); } }
        public ASDirectory TempPPSCommunicationsFolder { get { return new ASDirectory(GetUserTempDir(), "PPSCommunications", true); } }
        public ASDirectory UserTempPDFsDir { get { return GetUserTempPDFsDir(); } }

        public string AppVersionPath
        {
            // Has separators on both sides, for example "\SelnoTix\PPS8\". profileDir appends it
            // directly to a special folder path, which has no trailing separator, so the leading
            // one is required.
            get { return Path.DirectorySeparatorChar + "SelnoTix" + Path.DirectorySeparatorChar + "PPS8" + Path.DirectorySeparatorChar; }
        }

        public ASDirectory GetProgramDataDir(PPSDataType dataType)
        {
            // SelnoTixDirs is the PPS8 folder itself. Any other type is a subfolder named after
            // the enum value, so Assets gives ProgramDataPath\Assets.
            return dataType == PPSDataType.SelnoTixDirs ? ProgramDataPath : new ASDirectory(ProgramDataPath, dataType.ToString());
        }

        /// <summary>
        /// The account's folder (SharedDataPath\ICAO) or, with no account, the shared data path;
        /// the data type's folder below it. Default and SelnoTixDirs are the folder itself.
        /// </summary>
        public ASDirectory GetSharedDataDir(PPSDataType dataType, IAccount account = null)
        {
            // With an account, its own Path is used instead of SharedDataPath. With no account and
            // no SharedDataPath, root is null.
            ASDirectory root = account != null ? account.Path : SharedDataPath;
            // Both Default and SelnoTixDirs return the root unchanged.
            return dataType == PPSDataType.Default || dataType == PPSDataType.SelnoTixDirs ? root : new ASDirectory(root, dataType.ToString());
        }

        public ASDirectory GetSharedDataDir(IAccount account)
        {
            return GetSharedDataDir(PPSDataType.Default, account);
        }

        public ASDirectory GetLocalProfileDataDir(PPSDataType dataType, IAccount account = null)
        {
            ASDirectory root = profileDir(Environment.SpecialFolder.LocalApplicationData, account);
            // Only Default returns the root here. SelnoTixDirs gets a subfolder named
            // "SelnoTixDirs", unlike GetSharedDataDir.
            return dataType == PPSDataType.Default ? root : new ASDirectory(root, dataType.ToString());
        }

        public ASDirectory GetLocalProfileDataDir(IAccount account)
        {
            return GetLocalProfileDataDir(PPSDataType.Default, account);
        }

        /// <summary>
        /// The default configuration templates stand in the installation's System folder; the PPS
        /// calculation program in "PPS Console", where the legacy code and ASLocation look for it.
        /// </summary>
        public ASDirectory GetProgramFilesDir(PPSPrograms Program)
        {
            // The result is ProgramFilesPath\System\PPS Default Config.
            if (Program == PPSPrograms.PPSDefaultConfig)
                return new ASDirectory(new ASDirectory(ProgramFilesPath, PPSPrograms.System.ToString()), "PPS Default Config");
            if (Program == PPSPrograms.PPSConsole)
                return new ASDirectory(ProgramFilesPath, "PPS Console");
            // Any other program uses its enum name as the folder name.
            return new ASDirectory(ProgramFilesPath, Program.ToString());
        }

        public ASDirectory GetRoamingProfileDataDir(IAccount account)
        {
            return profileDir(Environment.SpecialFolder.ApplicationData, account);
        }

        public ASDirectory GetUserTempDir()
        {
            // The current user's temp path plus "SelnoTix". The chart, PDF and communications
            // folders sit below it.
            return new ASDirectory(Path.GetTempPath(), "SelnoTix", true);
        }

        public ASDirectory GetUserTempChartsDir()
        {
            return new ASDirectory(GetUserTempDir(), "Charts", true);
        }

        public ASDirectory GetUserTempPDFsDir()
        {
            return new ASDirectory(GetUserTempDir(), "PDF documents", true);
        }

        public string GetOverflightCostAssetsPath()
        {
            // The result is ProgramDataPath\Assets\OverflightCost, returned as a path string.
            return new ASDirectory(GetProgramDataDir(PPSDataType.Assets), "OverflightCost").Path;
        }

        public ASDirectory METDataParentPath { get { return new ASDirectory(ProgramDataPath, "METData"); } }
        public ASDirectory METDataPath { get { return new ASDirectory(METDataParentPath, "MET"); } }
        public ASDirectory MET2DataPath { get { return new ASDirectory(METDataParentPath, "MET2"); } }
        public ASDirectory WXDataPath { get { return new ASDirectory(ProgramDataPath, "WX"); } }

        /// <summary>
        /// The newest upper-wind file's time; MinValue when there is none.
        /// </summary>
        public DateTime GetLatestUpperWindIssueDate()
        {
            if (!METDataPath.Exists)
                return DateTime.MinValue;
            // Only files directly in the MET folder count, not subfolders, and the time returned
            // is UTC. DefaultIfEmpty keeps Max from throwing when the folder exists but is empty.
            return new DirectoryInfo(METDataPath.Path).GetFiles().Select(f => f.LastWriteTimeUtc).DefaultIfEmpty(DateTime.MinValue).Max();
        }

        private ASDirectory profileDir(Environment.SpecialFolder folder, IAccount account)
        {
            // String concatenation: LocalApplicationData plus "\SelnoTix\PPS8\" gives
            // ...\Local\SelnoTix\PPS8\.
            var root = new ASDirectory(Environment.GetFolderPath(folder) + AppVersionPath);
            // With an account, the account's ICAO_ID folder sits below that root.
            return account == null ? root : new ASDirectory(root, account.ICAO_ID);
        }
        #endregion

        #region Users and accounts
        public event EventHandler CurrentUserChanged;

        public IUser CurrentUser
        {
            get { return m_CurrentUser; }
            set
            {
                // The static Equals returns true for two nulls and otherwise uses the user's own
                // Equals. Setting the same user again raises no event.
                if (Equals(m_CurrentUser, value))
                    return;
                m_CurrentUser = value;
                // Raised after the field is set, so handlers that read CurrentUser see the new
                // user.
                CurrentUserChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Independent of CurrentUser, and setting it raises no event.
        /// </summary>
        public IUser CurrentSystemUser { get; set; }

        public IUser GetCurrentUser()
        {
            return CurrentUser;
        }

        public void AddHKLMUser(IUser newUser)
        {
            // This changes memory only. Call UpdateRegistryHKLMUsers to write the change.
            add(m_HKLMUsers, newUser);
        }

        public void AddUser(IUser newUser)
        {
            add(m_Users, newUser);
        }

        public void UpdateUser(IUser existingUser, IUser newUser)
        {
            // Passing false skips the registry write that RemoveUser would make, so one write
            // happens after the add. The removal covers every account's set, so a user whose
            // CurrentAccount changed is dropped from the old set and added under the new one.
            RemoveUser(existingUser, false);
            AddUser(newUser);
            UpdateRegistryUsers();
        }

        public void RemoveHKLMUser(IUser existingUser, bool updateRegistry = true)
        {
            // Removes from every account's set; sets that become empty are kept.
            foreach (var users in m_HKLMUsers.Values)
                users.Remove(existingUser);
            if (updateRegistry)
                UpdateRegistryHKLMUsers();
        }

        public void RemoveUser(IUser existingUser, bool updateRegistry = true)
        {
            foreach (var users in m_Users.Values)
                users.Remove(existingUser);
            if (updateRegistry)
                UpdateRegistryUsers();
        }

        public void RemoveAccount(IAccount account)
        {
            // All three maps drop the account, but only the users map is written back. The HKLM
            // users in the registry are not rewritten here.
            m_Accounts.Remove(account.AccountId);
            m_Users.Remove(account);
            m_HKLMUsers.Remove(account);
            UpdateRegistryUsers();
        }

        public void UpdateRegistryHKLMUsers()
        {
            r_Adapter.UpdateHKLMUsers(m_HKLMUsers);
        }

        public void UpdateRegistryUsers()
        {
            r_Adapter.UpdateUsers(m_Users);
        }

        public void UpdateOnlyUsers()
        {
            r_Adapter.UpdateOnlyUsers(m_Users);
        }

        public void UpdateInstalledAccounts()
        {
            // The adapter receives the users map. Its keys include every account added through
            // AddAccount, even accounts without users.
            r_Adapter.UpdateOnlyAccounts(m_Users);
        }

        /// <summary>
        /// Makes the account's folder below the shared data folder and writes its AccountInfo.xml.
        /// </summary>
        public void AddAccountToSharedFolder(IAccount account, string sharedDataFolder, bool overWriteFile)
        {
            // The account folder is named by ICAO_ID below the given shared folder. An existing
            // AccountInfo.xml is kept unless overWriteFile is set.
            var folder = new ASDirectory(sharedDataFolder, account.ICAO_ID, true);
            if (overWriteFile || !File.Exists(Path.Combine(folder.Path, "AccountInfo.xml")))
                writeAccountInfo(account, folder);
        }

        public void GenerateAccountInfoXml(IAccount account)
        {
            // Writes into the account's own Path and always replaces the file.
            writeAccountInfo(account, new ASDirectory(account.Path.Path, "", true));
        }

        private static void writeAccountInfo(IAccount account, ASDirectory folder)
        {
            // Produces <Account><AccountId/><ICAO_ID/><Name/></Account>; XDocument.Save overwrites
            // any existing file.
            new XDocument(new XElement("Account",
                new XElement("AccountId", account.AccountId),
                new XElement("ICAO_ID", account.ICAO_ID),
                new XElement("Name", account.Name))).Save(Path.Combine(folder.Path, "AccountInfo.xml"));
        }

        public IUserSettings SettingsInstance(IUser user)
        {
            return m_UserSettingsResolver.ResolveUserSettings(this, user);
        }

        public ICollection<IUser> GetInstalledUser(string userName)
        {
            // Compares without case across all accounts. A user stored under two accounts is
            // returned twice, because SelectMany does not merge duplicates.
            return GetAllInstalledUsers().Where(u => string.Equals(u.UserNameString, userName, StringComparison.OrdinalIgnoreCase)).ToList();
        }

        public ICollection<IUser> GetInstalledUsers(IAccount account)
        {
            SortedSet<IUser> users;
            // Returns a copy, so callers cannot change the stored set. A null or unknown account
            // gives an empty list.
            return account != null && m_Users.TryGetValue(account, out users) ? users.ToList() : new List<IUser>();
        }

        public ICollection<IUser> GetAllInstalledUsers()
        {
            // Covers only m_Users; HKLM users are not included.
            return m_Users.Values.SelectMany(u => u).ToList();
        }

        public ICollection<IUser> GetInstalledHKLMUsers(IAccount account)
        {
            SortedSet<IUser> users;
            return account != null && m_HKLMUsers.TryGetValue(account, out users) ? users.ToList() : new List<IUser>();
        }

        public ICollection<IAccount> GetInstalledAccounts()
        {
            return m_Accounts.Values.ToList();
        }

        public ICollection<IAccount> GetInstalledActiveAutoUploadAccounts()
        {
            return m_Accounts.Values.Where(a => a.IsActiveAutoUploadAccount).ToList();
        }

        public IAccount GetAccountFromICAOName(string accountICAOId)
        {
            // Returns the first account whose ICAO_ID matches without case, or null if none
            // matches.
            return m_Accounts.Values.FirstOrDefault(a => string.Equals(a.ICAO_ID, accountICAOId, StringComparison.OrdinalIgnoreCase));
        }

        public void SetCurrentAccount(IAccount account)
        {
            // Only the registry is written; no in-memory state changes here.
            r_Adapter.SetCurrentAccount(account);
        }

        public void SetCurrentUser(IUser user)
        {
            // The registry is written first, and then the property raises CurrentUserChanged if
            // the user differs.
            r_Adapter.SetCurrentUser(user);
            CurrentUser = user;
        }

        /// <summary>
        /// A user without an account is kept under no account and so not listed.
        /// </summary>
        private static void add(Dictionary<IAccount, SortedSet<IUser>> users, IUser user)
        {
            // Returns silently, so a user without an account is kept in neither map.
            if (user.CurrentAccount == null)
                return;
            SortedSet<IUser> set;
            if (!users.TryGetValue(user.CurrentAccount, out set))
                users.Add(user.CurrentAccount, set = new SortedSet<IUser>());
            // SortedSet.Add does not replace an element that compares as equal. Removing first
            // makes the new object, with its current property values, the stored one.
            set.Remove(user);
            set.Add(user);
        }
        #endregion

        #region Licences and user checks
        public IDictionary<IUser, IUserLicense> GetUserLicenses(IAccount account)
        {
            return EUser.LicenseManager().GetUserLicenses(account);
        }

        /// <summary>
        /// The current user must be among the crew briefing users, compared by user name.
        /// </summary>
        public IUserCheckResult PerformUserCheck(ICollection<IUser> CBUsers)
        {
            return PerformUserCheck(CBUsers, CurrentUser);
        }

        public IUserCheckResult PerformUserCheck(ICollection<IUser> CBUsers, IUser currentUser)
        {
            // A null CBUsers list means an offline check: the membership test is skipped and only
            // the presence of a current user is checked.
            var result = new UserCheckResult { OfflineCheckPerformed = CBUsers == null };
            if (currentUser == null)
                result.ErrorMessage = "No current user is set.";
            else if (CBUsers != null && !CBUsers.Any(u => string.Equals(u.UserNameString, currentUser.UserNameString, StringComparison.OrdinalIgnoreCase)))
                result.ErrorMessage = string.Format("The user {0} is not a user of the account.", currentUser.UserNameString);
            // Success means no message was set. For example, with CBUsers holding "PILOT1" and a
            // current user "pilot1", the names match without case and the check succeeds.
            result.UserCheckSucceeded = result.ErrorMessage == null;
            return result;
        }

        public IUserCheckResult CheckUserValidity(IUser user, string password)
        {
            var result = new UserCheckResult();
            // A null or invalid user fails before the password is read. The password comparison is
            // exact and case-sensitive.
            if (user == null || !user.IsValid)
                result.ErrorMessage = "The user is not valid.";
            else if (user.Password != password)
                result.ErrorMessage = "The password is wrong.";
            result.UserCheckSucceeded = result.ErrorMessage == null;
            return result;
        }

        public string GetUserCheckErrorMessage(IUserCheckResult result)
        {
            // Gives an empty string for a null result or a successful check.
            return result == null || result.UserCheckSucceeded ? string.Empty : result.ErrorMessage;
        }

        public ISharedDataDirCheckResult PerformSharedDataDirCheck(IUser user)
        {
            var result = new SharedDataDirCheckResult();
            // dir is null when there is no user or the user has no account, and the error message
            // below tells that case apart from a missing folder.
            ASDirectory dir = user == null || user.CurrentAccount == null ? null : GetSharedDataDir(user.CurrentAccount);
            result.SharedDataDirCheckSucceeded = dir != null && dir.Exists;
            if (!result.SharedDataDirCheckSucceeded)
                result.ErrorMessage = dir == null ? "The user has no account." : string.Format("The shared data folder {0} does not exist.", dir.Path);
            return result;
        }
        #endregion

        #region NAV and border data
        public bool IsConnectionStringLocalAttachFileType(string connectionString)
        {
            return attachedFile(connectionString) != null;
        }

        public INAVDataSets GetInstalledNAV2Data()
        {
            return m_NAVDataSets;
        }

        public string GetNAV2ConnectionString(INAVDataSet dataSet = null, DateTime? dateTime = null, bool failIfNoneExists = true)
        {
            // With no data set given, the most recent valid one is chosen for the given time, or
            // the local current time. failIfNoneExists is passed on to that lookup.
            dataSet = dataSet ?? m_NAVDataSets.GetMostRecentValidNAVDataSet(dateTime ?? DateTime.Now, failIfNoneExists);
            return dataSet == null ? null : dataSet.ConnectionString;
        }

        public ASFileName GetNAVDatabaseFilename(INAVDataSet dataSet)
        {
            // Null when the data set has no connection string or the string names no
            // AttachDbFilename.
            string file = attachedFile(GetConnectionStringFromDataset(dataSet));
            return file == null ? null : new ASFileName(file);
        }

        public string GetConnectionStringFromDataset(INAVDataSet dataSet)
        {
            return dataSet == null ? null : dataSet.ConnectionString;
        }

        public ASDirectory GetLegacyNavPath(INAVDataSet m_navDataSet)
        {
            // The data set's LegacyPath is taken as a subfolder of the program data Nav folder.
            return new ASDirectory(GetProgramDataDir(PPSDataType.Nav), m_navDataSet.LegacyPath);
        }

        public IBorderDataSets GetInstalledBorderData()
        {
            return m_BorderDataSets;
        }

        public string GetBorderConnectionString(IBorderDataSet dataSet = null)
        {
            // Picks the most recent valid border set for the local current time; this overload
            // offers no failIfNoneExists option.
            dataSet = dataSet ?? m_BorderDataSets.GetMostRecentValidBorderDataSet(DateTime.Now);
            return dataSet == null ? null : dataSet.ConnectionString;
        }

        public ASFileName GetBorderDatabaseFilename(IBorderDataSet dataSet)
        {
            string file = attachedFile(dataSet == null ? null : dataSet.ConnectionString);
            return file == null ? null : new ASFileName(file);
        }

        public string BorderIntersectionConnectionString
        {
            // Uses the first border intersection set added, or null when none was added.
            get { return m_BorderIntersectionDataSets.Select(d => d.ConnectionString).FirstOrDefault(); }
        }

        /// <summary>
        /// The AttachDbFilename of a connection string; null when it names none or is no
        /// connection string.
        /// </summary>
        private static string attachedFile(string connectionString)
        {
            if (string.IsNullOrEmpty(connectionString))
                return null;
            // DbConnectionStringBuilder looks up keys without case. For example, "Data
            // Source=.;AttachDbFilename=C:\data\nav.mdf" yields "C:\data\nav.mdf".
            var builder = new DbConnectionStringBuilder();
            try
            {
                builder.ConnectionString = connectionString;
            }
            catch (ArgumentException)
            {
                // A malformed string makes the ConnectionString setter throw ArgumentException,
                // which is treated as naming no file.
                return null;
            }
            object file;
            // A value that is empty or not a string is treated as no file.
            return builder.TryGetValue("AttachDbFilename", out file) && !string.IsNullOrEmpty(file as string) ? (string)file : null;
        }
        #endregion

        #region Options
        public bool IsLocalTimeEnabled { get; set; }
        public string GoogleAPIKey { get; set; }
        public int InfoWarningBannerAutoTimeoutSeconds { get; set; }
        public string RunwayAnalysisIntegratorLogin { get; set; }
        public string RunwayAnalysisIntegratorPassword { get; set; }
        public bool OfflineModeEnabled { get; set; }

        public bool ShouldCheckIfFlightsWereDownloadedBeforeUpload
        {
            // Read through the adapter on every access; the value is not cached.
            get { return r_Adapter.GetShouldCheckIfFlightsWereDownloadedBeforeUpload(); }
        }

        public bool ShouldUseNewRouteGenerator
        {
            get { return r_Adapter.GetShouldUseNewRouteGenerator(); }
        }

        /// <summary>
        /// The FIRs to avoid, from the user's (by default the current user's) company settings.
        /// </summary>
        public string AvoidFIR(IUser user = null)
        {
            // With no user given and no current user, null is passed to the resolver.
            IUserSettings settings = SettingsInstance(user ?? CurrentUser);
            return settings == null ? null : settings.AvoidFIR;
        }

        /// <summary>
        /// The corporate settings of the current user's account.
        /// </summary>
        public ICorporateSettings CorporateSettings
        {
            // Built on first access with the CurrentUser of that moment, and then reused.
            get { return m_CorporateSettings ?? (m_CorporateSettings = new MCorporateSettingsAdapter(this, CurrentUser).CreateCorporateSettings()); }
        }

        public IAccount DefaultAutoUploadAccount { get; set; }
        public string AutoUploadHours { get; set; }
        public string AutoOptimizeRouteHours { get; set; }
        public string AutoUploadATCFilingHoursPriorSTD { get; set; }
        public bool AutoUploadAcceptNoWind { get; set; }
        public bool AutoCleanOrphanedCBFlight { get; set; }
        public bool AutoUploadEnableOptimumFLAlternates { get; set; }
        public bool AutoUploadNextlegUnknownNoTankering { get; set; }
        public int AutoUploadCargoDifference { get; set; }
        public int AutoUploadZeroFuelMassDifference { get; set; }
        public int AutoUploadPaxDifference { get; set; }
        public ASTime AutoUploadLatestUploadTimeBeforeSTD { get; set; }
        public bool AutoUploadAllowPaxOffload { get; set; }
        public bool AutoUploadAllowCargoOffload { get; set; }
        public bool AutoUploadAllowDCTRoutes { get; set; }
        public bool AutoUploadAllowNonValidRoute { get; set; }
        public RouteUploadTypeSettings AutoUploadAllowRouteUploadType { get; set; }
        public UseRouteFromTypeSettings AutoUploadUseRouteFromType { get; set; }
        public UseRouteFromTypeSettings AutoUploadUseAlternateRouteFromType { get; set; }
        public bool AutoUploadAllowUnderfuel { get; set; }
        public UploadFilter AutoUploadFilter { get; set; }

        /// <summary>
        /// The setter is private. SaveLiveUpdateProxySettings writes whatever object it is given
        /// and does not replace this property.
        /// </summary>
        public ILiveUpdateProxySettings LiveUpdateProxySettings { get; private set; }

        public void SaveLiveUpdateProxySettings(ILiveUpdateProxySettings liveUpdateSettings)
        {
            r_Adapter.UpdateLiveUpdateProxySettings(liveUpdateSettings);
        }

        public ISqlServerSettings SqlServerSettings { get; private set; }

        public void SaveSqlServerSettings(ISqlServerSettings sqlServerSettings)
        {
            r_Adapter.UpdateSqlServerSettings(sqlServerSettings);
        }

        public string AviationCloudAddress { get; set; }
        public string AviationCloudTestAddress { get; set; }
        public string AviationCloudUserName { get; set; }
        public int AviationCloudTimeOut { get; set; }
        public string AviationCloudPasswordString { get; set; }

        public List<Foundation.PelroVo.CSVIntegrityResult> ExecuteCSVIntegrityCheck(IUser user)
        {
            return IntegrityChecker.Instance.ExecuteCSVIntegrityCheck(user);
        }

        public string ExecuteIntegrityCheck(IUser user)
        {
            return IntegrityChecker.Instance.ExecuteIntegrityCheck(user);
        }

        public string ExecuteIntegrityRepairing(IUser user)
        {
            return IntegrityChecker.Instance.ExecuteIntegrityRepairing(user);
        }

        /// <summary>
        /// Icing allowance, in percent of the fuel burnt in icing conditions (InstallRoot values).
        /// </summary>
        public int DefaultIcingPercentage { get; set; }
        public int MinIcingPercentage { get; set; }
        /// <summary>
        /// Starts at 100 percent, the upper end of the allowance range.
        /// </summary>
        public int MaxIcingPercentage { get; set; } = 100;

        /// <summary>
        /// Both values are read through the adapter on every access.
        /// </summary>
        public string CurrentAppVersionNumber { get { return r_Adapter.GetCurrentAppVersionNumber(); } }
        public string CurrentAppName { get { return r_Adapter.GetCurrentAppName(); } }

        public void SaveAutoUploadSettings()
        {
            r_Adapter.SaveAutoUploadSettings(this);
        }

        public void SaveUserSpecificSettings()
        {
            r_Adapter.SaveUserSpecificSettings(this);
        }

        public void SaveInstallRootSettings()
        {
            r_Adapter.SaveInstallRootSettings(this);
        }

        /// <summary>
        /// The registry values that SaveInstallRootSettings, UpdateInstalledAccounts and SetCurrentAccount
        /// write, unwritten (for a write by an elevated helper).
        /// </summary>
        public FSettingsLeaf GetFSettingsLeafToSaveInstallRootSettings()
        {
            // Builds the registry leaf from this object's current values.
            return r_Adapter.GetFSettingsLeafToSaveInstallRootSettings(this);
        }

        public List<FSettingsLeaf> GetFSettingsLeafToUpdateAccountInRegistry(IAccount account)
        {
            return r_Adapter.GetFSettingsLeafToUpdateAccountInRegistry(account);
        }

        public List<FSettingsLeaf> GetFSettingsLeafToUpdateOnlyAccounts()
        {
            return r_Adapter.GetFSettingsLeafToUpdateOnlyAccounts(m_Users);
        }

        public FSettingsLeaf GetFSettingsLeafToSetCurrentAccount(IAccount account)
        {
            return r_Adapter.GetFSettingsLeafToSetCurrentAccount(account);
        }

        public void SaveAllSettings()
        {
            // Five separate adapter writes in this order. If one throws, the writes after it do
            // not run.
            SaveInstallRootSettings();
            SaveAutoUploadSettings();
            SaveUserSpecificSettings();
            SaveLiveUpdateProxySettings(LiveUpdateProxySettings);
            SaveSqlServerSettings(SqlServerSettings);
        }

        /// <summary>
        /// Conversion factors and fuel densities (US gallon, pound); the densities are InstallRoot values.
        /// </summary>
        public double GallonLiterFactor { get { return 3.785411784; } }
        /// <summary>
        /// Fixed factors: one US gallon is 3.785411784 L, and one kg is 2.20462262185 lb. For
        /// example, jet fuel at 6.7 lb per gallon is 6.7 / 2.20462 ≈ 3.039 kg per gallon, which is
        /// about 0.803 kg/L.
        /// </summary>
        public double KgLbsFactor { get { return 2.20462262185; } }
        public double AvGasDensityLbsPerUsGallon { get; set; } = 6.0;
        public double JetFuelDensityLbsPerUsGallon { get; set; } = 6.7;
        #endregion

        #region IManager
        public Type EntityType
        {
            // Reports the settings interface type, not the concrete class.
            get { return typeof(IDomainSettings); }
        }
        #endregion
    }
}
