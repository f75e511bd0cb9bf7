/*
 * Declares the contract for one settings manager that extends IGenericManager and puts many things
 * behind a single interface: application and user directories, the current and installed users and
 * accounts, navigation and border data sets, auto-upload options, service credentials, unit
 * factors and user checks. Directories come back as ASDirectory values, often chosen by a
 * PPSDataType, a PPSPrograms value or an IAccount. Per-user preferences are reached through
 * SettingsInstance, which returns an IUserSettings. State changes go through the Add, Update,
 * Remove and Save methods, and the inline notes ask that the registry update methods follow each
 * change to the user lists. CurrentUserChanged is the only event declared.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASIoUtility;
using System.Collections.Generic;
using System;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IDomainSetings
    /// ---------------
    /// Classes implementing this interface act as an all-enveloping central singleton class managing all 
    /// application and user specific preference settings.
    /// </summary>
    public interface IDomainSettings : IGenericManager
    {
        /// <summary>
        /// Returns a location as a plain string, unlike the directory members below, which use
        /// ASDirectory.
        /// </summary>
        string GetGlobalLocationAddress();

        // Application specific settings
        // -----------------------------
        ASDirectory ProgramFilesPath { get; }
        /// <summary>
        /// These folders are get-only, so callers cannot reassign them through this interface;
        /// SharedDataPath further down is the only directory property with a setter.
        /// </summary>
        ASDirectory TempCommunicationsFolder { get; }
        ASDirectory TempPPSCommunicationsFolder { get; }
        ASDirectory UserTempPDFsDir { get; }
        /// <summary>
        /// Both user properties have setters. SetCurrentUser and GetCurrentUser below also deal
        /// with a current user, so an implementation changing one route should keep the other in
        /// step.
        /// </summary>
        IUser CurrentUser { get; set; }
        IUser CurrentSystemUser { get; set; }
        bool IsLocalTimeEnabled { get; }
        string GoogleAPIKey { get; set; }
        ASDirectory ProgramDataPath { get; }
        ASDirectory SharedDataPath { get; set; }
        int InfoWarningBannerAutoTimeoutSeconds { get; set; }
        /// <summary>
        /// The account argument defaults to null. The single-argument IAccount overloads beside
        /// these change how calls bind: GetSharedDataDir(account) binds to the IAccount overload.
        /// GetSharedDataDir(null) also binds there, because a null literal cannot convert to the
        /// PPSDataType enum.
        /// </summary>
        ASDirectory GetProgramDataDir(PPSDataType dataType);
        ASDirectory GetSharedDataDir(PPSDataType dataType, IAccount account = null);
        ASDirectory GetSharedDataDir(IAccount account);
        ASDirectory GetLocalProfileDataDir(PPSDataType dataType, IAccount account = null);
        ASDirectory GetLocalProfileDataDir(IAccount account);
        ASDirectory GetProgramFilesDir(PPSPrograms Program);
        ASDirectory GetRoamingProfileDataDir(IAccount account);
        ASDirectory GetUserTempDir();
        ASDirectory GetUserTempChartsDir();
        ASDirectory GetUserTempPDFsDir();
        string AppVersionPath { get; }

        // User specific services/methods
        // ------------------------------
        IUser GetCurrentUser();
        /// <summary>
        /// Each user mutation has an HKLM counterpart. The remove methods take updateRegistry,
        /// which is true unless the caller passes false; with false, the notes on the registry
        /// update methods below ask that those methods be called after the changes.
        /// </summary>
        void AddHKLMUser(IUser newUser);
        void AddUser(IUser newUser);
        void UpdateUser(IUser existingUser, IUser newUser);
        void RemoveHKLMUser(IUser existingUser, bool updateRegistry = true);
        void RemoveUser(IUser existingUser, bool updateRegistry = true);
        void RemoveAccount(IAccount account);
        void UpdateRegistryHKLMUsers(); // NOTE: Should be called every time there are changes
        void UpdateRegistryUsers(); // NOTE: Should be called every time there are changes

        void UpdateOnlyUsers();

        void UpdateInstalledAccounts();

        /// <summary>
        /// The shared folder arrives as a plain string, not as an ASDirectory like the path
        /// members.
        /// </summary>
        void AddAccountToSharedFolder(IAccount account, string sharedDataFolder, bool overWriteFile);

        void GenerateAccountInfoXml(IAccount account);

        /// <summary>
        /// Hands out the per-user IUserSettings view for the given user, which carries the user
        /// directories, license and journeylog flags.
        /// </summary>
        IUserSettings SettingsInstance(IUser user);

        /// <summary>
        /// GetInstalledUser takes a single user name yet returns a collection, so callers must
        /// handle zero or several matches.
        /// </summary>
        ICollection<IUser> GetInstalledUser(string userName);
        ICollection<IUser> GetInstalledUsers(IAccount account);
        ICollection<IUser> GetAllInstalledUsers();
        ICollection<IUser> GetInstalledHKLMUsers(IAccount account);
        ICollection<IAccount> GetInstalledAccounts();
        /// <summary>
        /// Both account lists come back as ICollection, so an empty result is a valid answer that
        /// callers must handle.
        /// </summary>
        ICollection<IAccount> GetInstalledActiveAutoUploadAccounts();
        IAccount GetAccountFromICAOName(string accountICAOId);
        event EventHandler CurrentUserChanged;
        
        // Application and User specific services/methods
        // ----------------------------------------------

        IDictionary<IUser, IUserLicense> GetUserLicenses(IAccount account);

        string GetOverflightCostAssetsPath();

        // NAV Services
        // ------------

        bool IsConnectionStringLocalAttachFileType(string connectionString);

        // Provides read-access to the MET data
        ASDirectory METDataPath { get; }

        // Provides read/write-access to the METDataParent
        ASDirectory METDataParentPath { get; }

        // Provides read-access to the Met2 file structure
        ASDirectory MET2DataPath { get; }

        // Provides read-access to the W&X file structure
        ASDirectory WXDataPath { get; }

        INAVDataSets GetInstalledNAV2Data();
        /// <summary>
        /// Every parameter has a default, so GetNAV2ConnectionString() is a valid call and passes
        /// null, null and true.
        /// </summary>
        string GetNAV2ConnectionString(INAVDataSet dataSet = null, DateTime? dateTime = null, bool failIfNoneExists = true);
        ASFileName GetNAVDatabaseFilename(INAVDataSet dataSet);
        string GetConnectionStringFromDataset(INAVDataSet dataSet);
        ASDirectory GetLegacyNavPath(INAVDataSet m_navDataSet);

        IBorderDataSets GetInstalledBorderData();
        /// <summary>
        /// Like the NAV2 version, GetBorderConnectionString() with no argument passes a null data
        /// set.
        /// </summary>
        string GetBorderConnectionString(IBorderDataSet dataSet = null);
        ASFileName GetBorderDatabaseFilename(IBorderDataSet dataSet);

        string RunwayAnalysisIntegratorLogin { get; }
        string RunwayAnalysisIntegratorPassword { get; }

        bool ShouldCheckIfFlightsWereDownloadedBeforeUpload { get; }
        bool ShouldUseNewRouteGenerator { get; }
        /// <summary>
        /// Takes an optional user and returns a string; IUserSettings exposes a get-only property
        /// with the same name.
        /// </summary>
        string AvoidFIR(IUser user = null);
        ICorporateSettings CorporateSettings { get; }

        /// <summary>
        /// The auto-upload options are all settable here; SaveAutoUploadSettings further down is
        /// the save method named for this group.
        /// </summary>
        IAccount DefaultAutoUploadAccount { get; set; }
        /// <summary>
        /// The hour values are strings, not numbers, so parsing and range checks fall to whoever
        /// reads or writes them.
        /// </summary>
        string AutoUploadHours { get; set; }
        string AutoOptimizeRouteHours { get; set; }
        string AutoUploadATCFilingHoursPriorSTD { get; set; }
        bool AutoUploadAcceptNoWind { get; set; }
        bool AutoCleanOrphanedCBFlight { get; set; }
        bool AutoUploadEnableOptimumFLAlternates { get; set; }
        bool AutoUploadNextlegUnknownNoTankering { get; set; }
        int AutoUploadCargoDifference { get; set; }
        int AutoUploadZeroFuelMassDifference { get; set; }
        int AutoUploadPaxDifference { get; set; }
        SelnoTix.Utility.ASUnits.Time.ASTime AutoUploadLatestUploadTimeBeforeSTD { get; set; }
        bool AutoUploadAllowPaxOffload { get; set; }
        bool AutoUploadAllowCargoOffload { get; set; }
        bool AutoUploadAllowDCTRoutes { get; set; }
        bool AutoUploadAllowNonValidRoute { get; set; }
        RouteUploadTypeSettings AutoUploadAllowRouteUploadType { get; set; }
        UseRouteFromTypeSettings AutoUploadUseRouteFromType { get; set; }
        UseRouteFromTypeSettings AutoUploadUseAlternateRouteFromType { get; set; }
        bool AutoUploadAllowUnderfuel { get; set; }
        UploadFilter AutoUploadFilter { get; set; }
        ILiveUpdateProxySettings LiveUpdateProxySettings { get; }
        /// <summary>
        /// The proxy and SQL Server settings are get-only properties, so callers change them by
        /// passing a whole object to the matching Save method.
        /// </summary>
        void SaveLiveUpdateProxySettings(ILiveUpdateProxySettings liveUpdateSettings);
        ISqlServerSettings SqlServerSettings { get; }
        void SaveSqlServerSettings(ISqlServerSettings sqlServerSettings);

        string AviationCloudAddress { get; set; }
        string AviationCloudTestAddress { get; set; }
        string AviationCloudUserName { get; set; }
        int AviationCloudTimeOut { get; set; }
        // Access to this must be restricted to the uploadflights manager and the settings plugin!
        string AviationCloudPasswordString { get; set; }

        /// <summary>
        /// Written with a fully qualified type because no using directive for
        /// Foundation.PelroVo is present.
        /// </summary>
        List<Foundation.PelroVo.CSVIntegrityResult> ExecuteCSVIntegrityCheck(IUser user);

        /// <summary>
        /// Both return a single string, while ExecuteCSVIntegrityCheck above returns a list of
        /// CSVIntegrityResult.
        /// </summary>
        string ExecuteIntegrityCheck(IUser user);
        string ExecuteIntegrityRepairing(IUser user);

        /// <summary>
        /// The default and the bounds are all get-only, so callers can read the icing range but
        /// cannot change it through this interface.
        /// </summary>
        int DefaultIcingPercentage { get; }
        int MinIcingPercentage { get; }
        int MaxIcingPercentage { get; }

        void AddAccount(IAccount account);
        /// <summary>
        /// These are method forms for setting the current account and user; CurrentUser above also
        /// has its own setter.
        /// </summary>
        void SetCurrentAccount(IAccount account);
        void SetCurrentUser(IUser user);

        string CurrentAppVersionNumber { get; }
        string CurrentAppName { get; }
        void SaveAutoUploadSettings();
        void SaveUserSpecificSettings();
        void SaveInstallRootSettings();

        string BorderIntersectionConnectionString { get; }

        /// <summary>
        /// The conversion factors and fuel densities are get-only doubles, so callers cannot
        /// override them per call.
        /// </summary>
        double GallonLiterFactor { get; }
        double KgLbsFactor { get; }
        double AvGasDensityLbsPerUsGallon { get; }
        double JetFuelDensityLbsPerUsGallon { get; }

        /// <summary>
        /// This sits beside the narrower save methods for auto-upload, user-specific and
        /// install-root settings.
        /// </summary>
        void SaveAllSettings();

        #region User validation method

        /// <summary>
        /// The two overloads differ only by the extra currentUser argument, and both return an
        /// IUserCheckResult that GetUserCheckErrorMessage takes as its input.
        /// </summary>
        IUserCheckResult PerformUserCheck(ICollection<IUser> CBUsers);
        IUserCheckResult PerformUserCheck(ICollection<IUser> CBUsers, IUser currentUser);
        IUserCheckResult CheckUserValidity(IUser user, string password);

        string GetUserCheckErrorMessage(IUserCheckResult result);

        #endregion

        #region Method For validating user shared data dir when loading the shared datadir

        ISharedDataDirCheckResult PerformSharedDataDirCheck(IUser user);

        #endregion

        DateTime GetLatestUpperWindIssueDate();
        /// <summary>
        /// A settable flag, unlike most of the get-only switches in this interface.
        /// </summary>
        bool OfflineModeEnabled { get; set; }
    }
}
