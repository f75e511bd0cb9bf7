/*
 * Reads the application's registry-backed install and per-user settings into an EDomainSettings
 * object, and writes account, user, auto-upload, proxy, SQL and module settings back. Two
 * FSettingsTree roots come from the FSettingsController singleton: the install (local-machine)
 * tree and the common (current-user) tree. Each instance caches both roots until a caller forces a
 * reload. CreateDomainSettings runs a fixed sequence under a static lock: the version step comes
 * first, because it stores the version name that later steps use to find their nodes, and it is
 * followed by folders, accounts and users, common data sets, auto-upload, user-specific, proxy,
 * SQL and cloud settings. The writers build FSettingsLeaf objects and persist them, and the Update
 * methods delete account and user subtrees whose IDs are absent from the map they are given.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Win32;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Every instance subscribes to the controller's change event when it is constructed, and each
    /// instance keeps its own cached copies of the two settings roots.
    /// </summary>
    public class MRegistrySettingsAdapter : IMRegistryAdapter
    {
		/// <summary>
		/// Cached current-user (common) root, loaded lazily by getCurrentUserRegistrySettings and
		/// replaced on a forced reload. ReadRWAIsEnabled, WriteRWAIsEnabled and
		/// GetInfoWarningBannerAutoTimeoutSeconds use this field directly, so an earlier call such
		/// as CreateDomainSettings must have loaded it.
		/// </summary>
		private FSettingsTree m_CurrentUserRegistrySettings;
		/// <summary>
		/// Cached install (local-machine) root, loaded lazily by getLocalMachineRegistrySettings.
		/// Most lookups in this class start from this tree.
		/// </summary>
		private FSettingsTree m_LocalMachineRegistrySettings;
		/// <summary>
		/// Name of the version subnode under the install root, stored by initialiseVersionSettings.
		/// initialiseFolderSettings and initialiseCommonDataConfigurationSettings look up their
		/// nodes through it, so that call must have run first.
		/// </summary>
		private string m_PlatformVersion;
		/// <summary>
		/// Assigned only in initialiseGisDataVersioner. That step runs inside CreateDomainSettings
		/// and not inside CreateUninitializedDomainSettings, so GetActiveDataVersion needs a full
		/// CreateDomainSettings call first.
		/// </summary>
		private MDataVersioner m_GisDataVersioner;
		/// <summary>
		/// Controls whether controller change events are forwarded. WriteCurrentUserToRegistry
		/// clears it while it writes and sets it again in a finally block, so the gate reopens even
		/// when that write throws.
		/// </summary>
		private bool m_ShouldNotifyOnCurrentUserChanged = true;
		/// <summary>
		/// Vendor name passed to every EDomainSettings built here and quoted in the error raised
		/// when the install root has no children.
		/// </summary>
		private readonly string r_VendorName = "SELNOTIX";
		private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MRegistrySettingsAdapter));
		private static ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MRegistrySettingsAdapter));
		/// <summary>
		/// Static, so settings creation is serialized across all adapter instances. Only the two
		/// Create methods take this lock, and the read and write helpers below run without it.
		/// </summary>
		private static object s_SettingsCreatorMutex = new object();

		/// <summary>
		/// Hooks the process-wide controller, so every change it reports is raised again through
		/// this adapter's own CurrentUserSettingsChanged event.
		/// </summary>
		public MRegistrySettingsAdapter() {
			FSettingsController.Instance().CurrentUserSettingsChanged += FSettingsController_CurrentUserSettingsChanged;
		}

		public event EventHandler CurrentUserSettingsChanged;

		/// <summary>
		/// Raises the event with this adapter as sender. It returns early while
		/// m_ShouldNotifyOnCurrentUserChanged is false, and with no subscribers the null check
		/// makes the call do nothing.
		/// </summary>
		private void OnCurrentUserSettingsChanged() {
			if (!m_ShouldNotifyOnCurrentUserChanged)
				return;

			if (CurrentUserSettingsChanged != null)
				CurrentUserSettingsChanged(this, new EventArgs());
		}

		void FSettingsController_CurrentUserSettingsChanged(object sender, EventArgs e) {
			OnCurrentUserSettingsChanged();
		}

		/// <summary>
		/// Builds a fully populated EDomainSettings. It throws SolroTecException when either root
		/// cannot be read as a settings tree, when the install root has no children, when
		/// CurrentVersion is empty, or when the version subnode is missing.
		/// </summary>
		public virtual EDomainSettings CreateDomainSettings()
        {
            // The lock covers both root fetches and the whole population sequence, so two creators
            // never interleave while they read and cache the shared roots.
            lock (s_SettingsCreatorMutex)
            {
				FSettingsTree commonRegistrySettings = getCurrentUserRegistrySettings();
				FSettingsTree localMachineRegistrySettings = getLocalMachineRegistrySettings();

                // getCurrentUserRegistrySettings casts with "as", so a controller object that is
                // not an FSettingsTree arrives here as null and is reported as an unreadable
                // installation.
                if (commonRegistrySettings == null)
                { 
					throw new SolroTecException(String.Format("Unable to read common registry settings. Please repair the application installation."));
                }
                if (localMachineRegistrySettings == null)
                {
					throw new SolroTecException(String.Format("Unable to read local machine registry settings. Please repair the application installation."));
                }
                // An install root with zero children is treated as a broken installation instead
                // of being read with defaults. The warning logs the node's full name before the
                // exception is thrown.
                if (localMachineRegistrySettings.Items.Count == 0)
				{
					m_log.WarningFormat("Found 0 child nodes in registry node {0}", localMachineRegistrySettings.FullName);
					throw new SolroTecException(String.Format("The node '" + r_VendorName + "' node has no child nodes. Please repair the application installation"));
				}

				EDomainSettings settings = new EDomainSettings(r_VendorName,this);

                // This step must come first. It stores m_PlatformVersion, which the folder and
                // common-data steps use to find their nodes. A false result means CurrentVersion
                // names a subnode that does not exist.
                if (initialiseVersionSettings(localMachineRegistrySettings,ref settings))
                {
					// Folders are read before accounts because getAccounts builds every account
					// path from the settings.SharedDataPath set in this step.
					initialiseFolderSettings(localMachineRegistrySettings,commonRegistrySettings, ref settings);
					initialiseUserAccountSettings(localMachineRegistrySettings, commonRegistrySettings, ref settings);
					// Reads the NAV2, Border and BorderIntersection data sets and creates the GIS
					// versioner. The Border and BorderIntersection readers throw when their nodes
					// are missing or empty.
					initialiseCommonDataConfigurationSettings(localMachineRegistrySettings, commonRegistrySettings, ref settings);
					// The boolean result is ignored. A missing AutoUpload node leaves the
					// auto-upload properties at their EDomainSettings defaults and only logs a
					// warning.
					initializeAutoUploadSettings(localMachineRegistrySettings, ref settings);

					initializeUserSpecificSettings(commonRegistrySettings, ref settings);
					// Proxy values are copied only when a Liveupdate node exists. A stored
					// PROXYPASSWORD that is not valid Base64 makes this step throw.
					initializeLiveUpdateProxySettings(localMachineRegistrySettings,ref settings);
					initializeSqlServerSettings(ref settings);
                    initializeAviationCloudSettings(ref settings);
                    
                }
                else
                {
					throw new SolroTecException(String.Format("Unable to find the platform version node in the local machine registry settings. Please repair the application installation."));
				}

				return settings;
            }
        }
		/// <summary>
		/// Same as CreateDomainSettings but does not throw on missing user account so that it can be used
		/// as part of a constructor.
		/// </summary>
		/// <returns>IDomainSettings</returns>
		public virtual EDomainSettings CreateUninitializedDomainSettings()
		{
			// Takes the same static lock as CreateDomainSettings and performs the same root and
			// version checks. After those checks it reads only folder and account/user data.
			lock (s_SettingsCreatorMutex)
			{
				FSettingsTree commonRegistrySettings = getCurrentUserRegistrySettings();
				FSettingsTree localMachineRegistrySettings = getLocalMachineRegistrySettings();

				if (commonRegistrySettings == null)
				{
					throw new SolroTecException(String.Format("Unable to read common registry settings. Please repair the application installation."));
				}
				if (localMachineRegistrySettings == null)
				{
					throw new SolroTecException(String.Format("Unable to read local machine registry settings. Please repair the application installation."));
				}
				if (localMachineRegistrySettings.Items.Count == 0)
				{
					m_log.WarningFormat("Found 0 child nodes in registry node {0}", localMachineRegistrySettings.FullName);
					throw new SolroTecException(String.Format("The node '" + r_VendorName + "' node has no child nodes. Please repair the application installation"));
				}

				EDomainSettings settings = new EDomainSettings(r_VendorName,this);

				if (initialiseVersionSettings(localMachineRegistrySettings, ref settings))
				{
					initialiseFolderSettings(localMachineRegistrySettings, commonRegistrySettings, ref settings);
					// Passing true makes getAccounts replace an account that fails validation with
					// a blank account instead of throwing. No common data, auto-upload, proxy, SQL
					// or cloud settings are read, so m_GisDataVersioner stays unset.
					initialiseUserAccountSettings(localMachineRegistrySettings, commonRegistrySettings, ref settings, true);
				}
				else
				{
					throw new SolroTecException(String.Format("Unable to find the platform version node in the local machine registry settings. Please repair the application installation."));
				}

				return settings;
			}
		}
		/// <summary>
		/// Copies every AutoUpload value onto retVal. When the node is missing it returns false and
		/// changes nothing. A single missing value gives false, 0 or null with a logged warning
		/// instead of an exception.
		/// </summary>
		protected bool initializeAutoUploadSettings(FSettingsTree localMachineRegistrySettings, ref EDomainSettings retVal) {
			// The node is looked up again from the cached install root, and the
			// localMachineRegistrySettings argument is not used for the lookup.
			var autoUploadTree = GetAutoUploadTree();

			if (autoUploadTree == null) {
				m_log.Warning("No auto upload settings found in registry!");
				return false;
			}

			retVal.AutoUploadAcceptNoWind = GetBinaryValue(autoUploadTree, "AcceptNoWind");
			retVal.AutoCleanOrphanedCBFlight = GetBinaryValue(autoUploadTree, "CleanOrphanedCBFlights");
			retVal.AutoUploadEnableOptimumFLAlternates = GetBinaryValue(autoUploadTree, "EnableOptimumFLAlternates");
			retVal.AutoUploadNextlegUnknownNoTankering = GetBinaryValue(autoUploadTree, "NextlegUnknownNoTankering");
			retVal.AutoUploadAllowPaxOffload = GetBinaryValue(autoUploadTree, "AllowPaxOffload");
			retVal.AutoUploadAllowCargoOffload = GetBinaryValue(autoUploadTree, "AllowCargoOffload");
			retVal.AutoUploadAllowUnderfuel = GetBinaryValue(autoUploadTree, "AllowUnderfuel");
			retVal.AutoUploadAllowDCTRoutes = GetBinaryValue(autoUploadTree, "AllowDCTRoutes");
			retVal.AutoUploadAllowNonValidRoute = GetBinaryValue(autoUploadTree, "AllowNonValidRoute");
			// Read after AllowNonValidRoute on purpose: that flag, already stored on retVal,
			// chooses the fallback when AllowRouteUploadType is absent.
			retVal.AutoUploadAllowRouteUploadType = GetRouteUploadTypeValue(autoUploadTree, "AllowRouteUploadType",retVal.AutoUploadAllowNonValidRoute);
			retVal.AutoUploadUseRouteFromType = GetUseRouteFromTypeValue(autoUploadTree, "UseRouteFromType");
			retVal.AutoUploadUseAlternateRouteFromType = GetUseRouteFromTypeValue(autoUploadTree, "UseAlternateRouteFromType");
			retVal.AutoUploadFilter = GetUploadFilterValue(autoUploadTree, "AutoUploadFilter");
			// The three difference values use GetNumericValue without a default, so a missing leaf
			// logs a warning and reads as 0.
			retVal.AutoUploadCargoDifference = GetNumericValue(autoUploadTree, "CargoDifference");
			retVal.AutoUploadZeroFuelMassDifference = GetNumericValue(autoUploadTree, "ZeroFuelMassDifference");
			retVal.AutoUploadPaxDifference = GetNumericValue(autoUploadTree, "PaxDifference");

            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SelnoTix","PPS8","AutoUpload","DataOutput");

			// The stored number counts minutes, so a DWORD of 90 becomes a 90-minute ASTime. A
			// missing leaf gives 0 minutes.
			retVal.AutoUploadLatestUploadTimeBeforeSTD = ASTime.Create<Minute>(GetNumericValue(autoUploadTree, "LatestUpdateMinutes"));
			// The hour settings are kept as raw strings. A missing leaf gives null, because
			// GetStringValue is called here without a default.
			retVal.AutoUploadHours = GetStringValue(autoUploadTree, "UploadHours");
			retVal.AutoOptimizeRouteHours = GetStringValue(autoUploadTree, "OptimizeRouteHours");
			retVal.AutoUploadATCFilingHoursPriorSTD = GetStringValue(autoUploadTree, "ATCFilingHoursPriorSTD");

			return true;
		}

		/// <summary>
		/// Searches from the cached install root instead of from the version node.
		/// SaveAutoUploadSettings writes through this same lookup, so reads and writes reach the
		/// same node.
		/// </summary>
		private FSettingsTree GetAutoUploadTree() {
			var localMachineRegistrySettings = getLocalMachineRegistrySettings();
			var autoUploadTree = localMachineRegistrySettings.FindNode("AutoUpload", true);
			return autoUploadTree;
		}

		/// <summary>
		/// Only the banner timeout is read here. Because a default of 10 is passed, a missing value
		/// gives 10 and logs no warning.
		/// </summary>
		protected bool initializeUserSpecificSettings(FSettingsTree commonRegistrySettings, ref EDomainSettings retVal) {
			if (commonRegistrySettings == null) {
				m_log.Warning("No user specific settings found in registry!");
				return false;
			}

			retVal.InfoWarningBannerAutoTimeoutSeconds = GetNumericValue(commonRegistrySettings, "InfoWarningBannerAutoTimeoutSeconds", false, 10);

			return true;
		}

		/// <summary>
		/// Searches from the install root with the flag set to true. initialiseFolderSettings
		/// instead reads the InstallRoot child of the version node. The SQL reader, the SQL writer
		/// and the SharedDataPath writer use this lookup.
		/// </summary>
		private FSettingsTree GetInstallRootTree() {
			var localMachineRegistrySettings = getLocalMachineRegistrySettings();
			var installRootTree = localMachineRegistrySettings.FindNode("InstallRoot", true);
			return installRootTree;
		}
		/// <summary>
		/// The result falls back to Strict. It becomes Standard only when the leaf is missing or is
		/// not a string and oldAllowNonValidRoute is true. A string that Enum.Parse rejects also
		/// leaves Strict, whatever the old flag says. Example: no leaf and AllowNonValidRoute read
		/// as 1 gives Standard, while the text "Bogus" gives Strict.
		/// </summary>
		private RouteUploadTypeSettings GetRouteUploadTypeValue(FSettingsTree tree, string keyName, bool oldAllowNonValidRoute) {
			var retVal = RouteUploadTypeSettings.Strict;
			if (tree == null)
				throw new ArgumentNullException("tree");

			var leaf = tree.FindData(keyName);
			if (leaf == null || leaf.ValueKind != RegistryValueKind.String) {
				// Handle nonValidRoute switch
				if (oldAllowNonValidRoute) {
					retVal = RouteUploadTypeSettings.Standard;
				}
				return retVal;
			}

			try {
				// This Enum.Parse overload is case-sensitive. It also accepts a numeric string,
				// which is not checked against the defined members. Any exception, including one
				// caused by a null string, is swallowed and the Strict default is kept.
				retVal = (RouteUploadTypeSettings)Enum.Parse(typeof(RouteUploadTypeSettings), leaf.Value as string);
			}
			catch (Exception) {
				// Do nothing
			}

			return retVal;

		}
		/// <summary>
		/// The value falls back to Previous when the leaf is missing, is not a string, or fails to
		/// parse. Both the primary and the alternate route source settings are read through this
		/// method.
		/// </summary>
		private UseRouteFromTypeSettings GetUseRouteFromTypeValue(FSettingsTree tree, string keyName) {
			var retVal = UseRouteFromTypeSettings.Previous;
			if (tree == null)
				throw new ArgumentNullException("tree");

			var leaf = tree.FindData(keyName);
			if (leaf == null || leaf.ValueKind != RegistryValueKind.String) {
				return retVal;
			}

			try {
				retVal = (UseRouteFromTypeSettings)Enum.Parse(typeof(UseRouteFromTypeSettings), leaf.Value as string);
			}
			catch (Exception) {
				// Do nothing
			}

			return retVal;

		}
		/// <summary>
		/// A missing, non-string, empty or unparsable value gives default(UploadFilter), which is
		/// the enum's zero value. The empty check avoids the exception Enum.Parse would throw on an
		/// empty string.
		/// </summary>
		private UploadFilter GetUploadFilterValue(FSettingsTree tree, string keyName) {
			var retVal = default(UploadFilter);
			if (tree == null)
				throw new ArgumentNullException("tree");

			var leaf = tree.FindData(keyName);
			if (leaf == null || leaf.ValueKind != RegistryValueKind.String) {
				return retVal;
			}

			try {
				string val = leaf.Value as string;
				if (string.IsNullOrEmpty(val))
					return retVal;
				retVal = (UploadFilter)Enum.Parse(typeof(UploadFilter), val);
			}
			catch (Exception) {
				// Do nothing
				return retVal;
			}

			return retVal;

		}
		/// <summary>
		/// When the leaf is missing or is not a string, this throws ASConfigurationsException if
		/// throwNoNotFound is set. Otherwise it logs a warning and returns defaultValue, which is
		/// null unless the caller supplies one. A DWORD leaf counts as not found here.
		/// </summary>
		private string GetStringValue(FSettingsTree tree, string keyName, bool throwNoNotFound = false, string defaultValue = null) {
			if (tree == null)
				throw new ArgumentNullException("tree");

			var leaf = tree.FindData(keyName);
			if (leaf == null || leaf.ValueKind != RegistryValueKind.String) {
				var msg = String.Format("Unable to find value {0}", keyName);
				if (throwNoNotFound)
					throw new ASConfigurationsException(msg);
				m_log.WarningFormat(msg);

				return defaultValue;
			}

			return leaf.Value as string;

		}

		/// <summary>
		/// Returns an int from DWORD or string data and never throws for missing or bad data unless
		/// throwonNotFound is set. Unparsable text and unknown value kinds give 0.
		/// </summary>
		private int GetNumericValue(FSettingsTree tree, string keyName, bool throwonNotFound = false, int? defaultValue = null) {
			if (tree == null)
				throw new ArgumentNullException("tree");

			var leaf = tree.FindData(keyName);

			// A supplied default takes priority over throwonNotFound and suppresses the warning.
			// Example: a missing InfoWarningBannerAutoTimeoutSeconds returns 10 silently.
			if (leaf == null) {
				if (defaultValue != null) {
					return defaultValue.Value;
				}
				var msg = String.Format("Unable to find value {0}", keyName);
				if (throwonNotFound)
					throw new ASConfigurationsException(msg);
				m_log.WarningFormat(msg);
				return 0;
			}
			// String data is parsed instead of rejected. "42" gives 42, while "abc" or "" gives 0,
			// because TryParse leaves its out value at 0 on failure.
			if (leaf.ValueKind == RegistryValueKind.String) {
				m_log.Info("Found non DWORD type for numeric value. Trying to parse...");
				string strVal = leaf.Value as string;
				int retVal = 0;
				int.TryParse(strVal, out retVal);

				return retVal;
			}

			// A DWORD is unboxed directly as int. QWORD, binary and other value kinds fall through
			// to a warning and 0.
			if (leaf.ValueKind == RegistryValueKind.DWord) {
				return (int)leaf.Value;
			}

			m_log.WarningFormat("Unrecognized registry data type for value {0}", keyName);
			return 0;
		}

		/// <summary>
		/// Any positive number counts as true: 1 or 5 gives true, and 0 or -1 gives false. A
		/// missing leaf yields defaultValue, which is passed on as the numeric default 1 or 0.
		/// </summary>
		private bool GetBinaryValue(FSettingsTree tree, string keyName, bool defaultValue = false) {
			var value = GetNumericValue(tree, keyName, false, defaultValue ? 1 : 0);
			return value > 0;
		}

		/// <summary>
		/// Reads CurrentVersion from the install root and stores it both in m_PlatformVersion and
		/// on retVal. It then reports whether a child node with that name exists. An empty or
		/// missing CurrentVersion throws instead of returning false.
		/// </summary>
		protected bool initialiseVersionSettings(FSettingsTree localMachineRegistrySettings, ref EDomainSettings retVal)
		{
			m_PlatformVersion = localMachineRegistrySettings.GetValue("CurrentVersion", "");

			if (String.IsNullOrEmpty(m_PlatformVersion))
			{
                throw new SolroTecException(String.Format("Unable to read the current platform version in the local machine registry settings. Please repair the application installation."));
			}

			retVal.SetPlatformVersion(m_PlatformVersion);

			return localMachineRegistrySettings.FindNode(m_PlatformVersion, false) != null;
		}

        private void WriteRegistryDebug(FSettingsTree lookingAt, string lookingFor)
        {
            string debugString = String.Format("Looking for value: {0} at {1}", lookingFor, lookingAt);
        }

        /// <summary>
        /// Requires the version node and its InstallRoot child to exist and to have children, and
        /// then copies the install values. Each GetValue default is the setting's current value, so
        /// an absent leaf keeps the EDomainSettings default.
        /// </summary>
        protected void initialiseFolderSettings(FSettingsTree localMachineRegistrySettings, FSettingsTree commonRegistrySettings, ref EDomainSettings settings)
		{
			FSettingsTree platFormVersion = localMachineRegistrySettings.FindNode(m_PlatformVersion);
            WriteRegistryDebug(platFormVersion, m_PlatformVersion);

			if (platFormVersion == null || platFormVersion.Items.Count == 0)
			{
                throw new SolroTecException(String.Format("Unable to read the PPS data in the local machine registry settings. Please repair the application installation."));
			}

            FSettingsTree installRootItem = platFormVersion.FindNode("InstallRoot");
            WriteRegistryDebug(platFormVersion, "InstallRoot");
            if (installRootItem == null || installRootItem.Items.Count == 0)
			{
                throw new SolroTecException(String.Format("Unable to read the PPS data in the local machine registry settings. Please repair the application installation."));
			}

			settings.AppName = installRootItem.GetValue("AppName", "FlightPlanning");
			settings.DefaultIcingPercentage = installRootItem.GetValue("DefaultIcingPercentage", settings.DefaultIcingPercentage);
			settings.MinIcingPercentage = installRootItem.GetValue("MinIcingPercentage", settings.MinIcingPercentage);
			settings.MaxIcingPercentage = installRootItem.GetValue("MaxIcingPercentage", settings.MaxIcingPercentage);
			settings.AvGasDensityLbsPerUsGallon = installRootItem.GetValue("AvGasDensityLbsPerUsGallon", settings.AvGasDensityLbsPerUsGallon);
			settings.JetFuelDensityLbsPerUsGallon = installRootItem.GetValue("JetFuelDensityLbsPerUsGallon", settings.JetFuelDensityLbsPerUsGallon);
			// SharedDataPath defaults to an empty path. getAccounts later uses its Name as the
			// base for every account folder.
			settings.SharedDataPath = new ASDirectory(installRootItem.GetValue("SharedDataPath", ""));
		}

		/// <summary>
		/// The order matters. Accounts are built and registered before
		/// ConfigureAlternateFilingAccounts, which looks them up in settings, and before the users,
		/// which resolve their CurrentAccount against the same dictionary. Current-user and
		/// local-machine users are loaded into separate collections.
		/// </summary>
		protected void initialiseUserAccountSettings(FSettingsTree localMachineRegistrySettings, FSettingsTree commonRegistrySettings, ref EDomainSettings settings, bool ignoreInvalidAcc = false)
		{
            WriteRegistryDebug(localMachineRegistrySettings,"Accounts");

            List<FSettingsTree> regAccounts = GetAccountsFromRegistry();

            Dictionary<long, IAccount> accounts = getAccounts(regAccounts,ref settings,ignoreInvalidAcc);
			registerAccounts(accounts, ref settings);
			// Exceptions from alternate filing lookups are not caught here. A bad alternate
			// reference therefore aborts settings creation even when ignoreInvalidAcc is true.
			ConfigureAlternateFilingAccounts(settings);
			SetDefaultAutoUploadAccount(settings, accounts);

			List<FSettingsTree> regUsers = GetUsersFromRegistry();

            Dictionary<long, IUser> users = getUsers(regUsers, accounts);
			registerUsers(users, ref settings);

			List<FSettingsTree> hklmRegUsers = GetHKLMUsersFromRegistry();

			Dictionary<long, IUser> hklmusers = getUsers(hklmRegUsers, accounts);
			registerHKLMUsers(hklmusers, ref settings);

            // CurrentUser is chosen only from the current-user set. The result is null when the
            // Users tree has no CurrentUser value or that value names a user that failed to load.
            settings.CurrentUser = getCurrentUserFromUsers(getUsersTree(), users);
		}

		/// <summary>
		/// Does nothing when there is no AutoUpload node. A missing
		/// DefaultScheduledFlightsUploadAccount reads as 0 with a warning. When no account has that
		/// ID, DefaultAutoUploadAccount is set to null and a second warning is logged.
		/// </summary>
		private void SetDefaultAutoUploadAccount(EDomainSettings settings, Dictionary<long, IAccount> accounts) {
			var tree = getLocalMachineRegistrySettings().FindNode("AutoUpload", true);
			if (tree != null) {
				var id = GetNumericValue(tree, "DefaultScheduledFlightsUploadAccount");
				// Matches on AccountId instead of the dictionary key. Both values come from the
				// registry node name, because getAccount and the blank-account path both parse it.
				IAccount account = accounts.Where(a => a.Value.AccountId == id).Select(kp => kp.Value).FirstOrDefault();
				if (account == null) {
					s_Log.Warning("Unable to find default auto upload account");
				}

				settings.DefaultAutoUploadAccount = account;
			}
		}

		/// <summary>
		/// Returns null when the account's EnableAlternateFilingAccount value is 0 or missing.
		/// Otherwise it returns the installed account whose ID is stored in AlternateFilingAccount,
		/// and it throws ASConfigurationsException if that leaf or that account is missing.
		/// </summary>
		public IAccount GetAlternateFilingAccount(IAccount account, EDomainSettings settings) {
			var tree = GetAccountSettingsTree(account as EAccount);
			if (tree == null)
				return null;

			var enabled = GetNumericValue(tree, "EnableAlternateFilingAccount");
			if (enabled > 0) {
				// An enabled flag without a target leaf is treated as an error, not as disabled.
				if (tree.FindData("AlternateFilingAccount") == null)
					throw new ASConfigurationsException("Unable to find 'AlternateFilingAccount' leaf in registry: " + account.ICAO_ID);

				int accountId = GetNumericValue(tree, "AlternateFilingAccount");

				// The target is looked up in settings, so this method works only after
				// registerAccounts has filled them. ConfigureAlternateFilingAccounts runs right
				// after that step.
				var foundAccount = settings.GetInstalledAccounts().Where(acc => acc.AccountId == accountId).FirstOrDefault();
				if (foundAccount == null) {
					throw new ASConfigurationsException(String.Format("Unable to find alternate filing account with ID: {0} for account {1}", accountId, account.ICAO_ID));
				}

				return foundAccount;
			}
			return null;
		}

		/// <summary>
		/// forceReload fetches the install root again first. When no Users node exists, a new
		/// FSettingsTree named Users is created under the root with the root's Source, so callers
		/// receive a tree object rather than null.
		/// </summary>
		private FSettingsTree GetHKLMUsersTree(bool forceReload = false) {
			FSettingsTree accountsTree = getLocalMachineRegistrySettings(forceReload).FindNode("Users", true);

			if (accountsTree == null) // Fallback to defaults
				return new FSettingsTree("Users", getLocalMachineRegistrySettings(), getLocalMachineRegistrySettings().Source);
			return accountsTree;
		}

		/// <summary>
		/// Finds the local-machine subtree named after the user's ID. When none exists, it builds a
		/// new tree with that name under Users.
		/// </summary>
		private FSettingsTree getHKLMUserSettingsTree(EUser user) {
			FSettingsTree usersTree = GetHKLMUsersTree();
			FSettingsTree userTree = usersTree.Items.Where(f => f.Name == user.Id.ToString()).OfType<FSettingsTree>().FirstOrDefault();
			if (userTree != null)
				return userTree;

			return new FSettingsTree(user.Id.ToString(), usersTree, getLocalMachineRegistrySettings().Source);
		}

		/// <summary>
		/// Same pattern as GetHKLMUsersTree for the Accounts node. DeleteRemovedAccounts passes
		/// true so that it works on a freshly fetched tree.
		/// </summary>
		private FSettingsTree GetAccountsTree(bool forceReload = false) {
			FSettingsTree accountsTree = getLocalMachineRegistrySettings(forceReload).FindNode("Accounts", true);

			if (accountsTree == null) // Fallback to defaults
				return new FSettingsTree("Accounts", getLocalMachineRegistrySettings(), getLocalMachineRegistrySettings().Source);
			return accountsTree;
		}

		/// <summary>
		/// Finds the account subtree by its numeric name. When none exists, it builds a new one
		/// with the root's Source, which lets GetFSettingsLeafToUpdateAccountInRegistry write a new
		/// account.
		/// </summary>
		private FSettingsTree getAccountSettingsTree(EAccount account) {
			FSettingsTree accountsTree = GetAccountsTree();
			FSettingsTree accountTree = accountsTree.Items.Where(f => f.Name == account.AccountId.ToString()).OfType<FSettingsTree>().FirstOrDefault();
			if (accountTree != null)
				return accountTree;

			return new FSettingsTree(account.AccountId.ToString(), accountsTree, getLocalMachineRegistrySettings().Source);
		}

		/// <summary>
		/// Returns the smallest positive ID not used by an account subtree, and 1 when there are
		/// none. The account argument is not used.
		/// </summary>
		public long GetNewAccountId(IAccount account) {
			if (GetAccountsTree() == null) {
				return 1;
			}

			var namesOfExistingAccounts = GetAccountsTree().Items.OfType<FSettingsTree>().Select(f => f.Name);
			if (namesOfExistingAccounts == null || namesOfExistingAccounts.Count() == 0) {
				return 1;
			}
			var listOfIDs = new List<int>();

			// Every subtree name must parse as an int. A single non-numeric account hive makes the
			// method throw instead of skipping that hive.
			foreach (string sAccountId in namesOfExistingAccounts) {
				int ItemsAccountId;
				if (!Int32.TryParse(sAccountId, out ItemsAccountId)) {
					throw new Exception("Unable to save account. Registry contains an account hive with an invalid ID");
				}
				else {
					listOfIDs.Add(ItemsAccountId);
				}
			}

			//Find the smallest unused ID
			if (listOfIDs.Count > 0) {
				// Example: existing IDs 1, 2 and 4 give a maximum of 4, and the loop returns 3.
				// IDs 1, 2 and 3 leave no gap, so the method returns 4.
				int nMaxAccountIndex = listOfIDs.OrderBy(e => e).Last();
				for (int i = 1; i <= nMaxAccountIndex; i++) {
					if (!listOfIDs.Contains(i))
						return i;
				}
				return ++nMaxAccountIndex;
			}

			return 1;
		}

		/// <summary>
		/// Get the regisered accounts from the Selnotix section (LOCAL_MASTER... HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\SELNOTIX\Accounts)
		/// </summary>
		/// <returns></returns>
		public List<FSettingsTree> GetAccountsFromRegistry() {
			FSettingsTree accountsTree = GetAccountsTree();
			var retVal = new List<FSettingsTree>();
			if (accountsTree == null)
				return retVal;

			foreach (FSettingsItem item in accountsTree.Items) {
				if (item is FSettingsTree)
					retVal.Add((FSettingsTree)item);
			}

			return retVal;
		}

		/// <summary>
		/// Gets the accounts registered under Accounts
		/// </summary>
		/// <returns></returns>
		public List<IAccount> GetRegisteredAccounts() {
			List<IAccount> retVal = new List<IAccount>();
			FSettingsTree accountsTree = GetAccountsTree();
			if (accountsTree == null)
				return retVal;

			foreach (FSettingsItem item in accountsTree.Items) {
				if (item is FSettingsTree) {
					FSettingsTree tree = (item as FSettingsTree);
					EAccount acc = new EAccount();
					acc.ICAO_ID = tree.GetValue("ICAO_ID", "");
					acc.Name = tree.GetValue("Name", "");
					acc.Path = (ASDirectory)tree.GetValue("Path", "");
					acc.AccountId = long.Parse(tree.Name);
					retVal.Add(acc);
				}
			}
			return retVal;
		}
        /// <summary>
        /// Gets the accounts from the settings data
        /// </summary>
        /// <param name="regAccounts">List of FSettingsTree read from registry hives</param>
        /// <param name="settings">EDomainSettings containing the raw settings and current user ID</param>
        /// <param name="ignoreInvalidAccounts">Replace invalid accounts with blank accounts instead of throwing</param>
        private Dictionary<long, IAccount> getAccounts(List<FSettingsTree> regAccounts, ref EDomainSettings settings, bool ignoreInvalidAccounts = false)
        {
            Dictionary<long, IAccount> accounts = new Dictionary<long, IAccount>();
            foreach (FSettingsTree tree in regAccounts)
            {
                // The Name of settings.SharedDataPath, or "" when it is null, is the base that
                // getAccount combines with each ICAO ID.
                string sharedPathBase = "";
                if (settings.SharedDataPath != null)
                {
                    sharedPathBase = settings.SharedDataPath.Name;
                }

                if (ignoreInvalidAccounts)
                {
                    try
                    {
                        IAccount account = getAccount(tree, sharedPathBase);
                        // Dictionary.Add throws ArgumentException on a repeated ID, and the
                        // tolerant catch below does not handle that exception.
                        accounts.Add(account.AccountId, account);
                    }
                    catch (SolroTecException e)
                    {
                        // In tolerant mode an invalid account with a numeric node name becomes a
                        // blank, inactive account under the shared base. A non-numeric name is
                        // dropped after the warning.
                        s_Log.Warning(e.Message + "\nUsing blank account...");
                        long actId = -1;
                        if (tree != null && !string.IsNullOrEmpty(tree.Name) && long.TryParse(tree.Name, out actId)) {
							EAccount blankUnknownAccount = new EAccount(actId, "", "", (ASDirectory)sharedPathBase, false);
							accounts.Add(blankUnknownAccount.AccountId, blankUnknownAccount);
						}
					}
                }
                else
                {
                    IAccount account = getAccount(tree, sharedPathBase);
                    accounts.Add(account.AccountId, account);
                }
            }
            return accounts;
        }

        /// <summary>
        /// Registers the given settings
        /// </summary>
        private void registerAccounts(Dictionary<long,IAccount> accounts, ref EDomainSettings settings)
        {
            foreach (IAccount acc in accounts.Values)
            {
                if (!settings.AccountExists(acc.Name))
                {
                    settings.AddAccount(acc);
                }
                else
                {
                    m_log.Info(String.Format("Ignoring duplicate account, account name was: {0}", acc.Name));
                }
            }
        }

        /// <summary>
        /// Creates and persists the vendor settings tree below the current version settings
        /// </summary>
        private void EnsureUsersTreeExists()
        {
			FSettingsTree usersTree = new FSettingsTree(@"SOFTWARE\SELNOTIX", GetCurrentVersionSettings());
			usersTree.PersistValue();
        }
        
        /// <summary>
        /// Gets the user settings tree
        /// </summary>
        /// <param name="bForceReload"></param>
        /// <returns></returns>
        private FSettingsTree getUsersTree(bool bForceReload = false)
        {
            FSettingsTree commonSettings = getCurrentUserRegistrySettings(bForceReload);
            FSettingsTree usersTree = commonSettings.FindNode("Users", true);
            if (usersTree == null)
            {
                // Unlike the local-machine fallbacks, this tree is built without passing the
                // root's Source.
                usersTree = new FSettingsTree("Users", commonSettings);
            }
            return usersTree;
        }

        /// <summary>
        /// Reads the users from the local machine registry settings
        /// </summary>
        /// <returns></returns>
        public List<FSettingsTree> GetHKLMUsersFromRegistry()
        {
			FSettingsTree usersTree = GetHKLMUsersTree();
            List<FSettingsTree> retVal = new List<FSettingsTree>();
            if (usersTree == null)
                return retVal;

            foreach (FSettingsItem item in usersTree.Items)
            {
                if (item is FSettingsTree)
                    retVal.Add((FSettingsTree)item);
            }

            return retVal;
        }
        /// <summary>
        /// Reads the users from the current user registry settings
        /// </summary>
        /// <returns></returns>
        public List<FSettingsTree> GetUsersFromRegistry()
        {
            FSettingsTree usersTree = getUsersTree();
            if (usersTree == null || usersTree.Items.Count == 0)
            {
                return new List<FSettingsTree>();
            }
            List<FSettingsTree> retVal = new List<FSettingsTree>();
            foreach (FSettingsItem item in usersTree.Items)
            {
                if (item is FSettingsTree)
                    retVal.Add((FSettingsTree)item);
            }
            return retVal;
        }

        /// <summary>
        /// Creates the users from the settings tree
        /// </summary>
        /// <param name="regUsers">Settings trees of the users</param>
        /// <param name="accounts">Installed accounts</param>
        /// <returns></returns>
        private Dictionary<long, IUser> getUsers(List<FSettingsTree> regUsers,Dictionary<long, IAccount> accounts)
        {
            Dictionary<long, IUser> users = new Dictionary<long, IUser>();
            foreach (FSettingsTree tree in regUsers)
            {
                try
                {
                    long nUserId = -1;
                    if (long.TryParse(tree.Name, out nUserId))
                    {
                        IUser newUser = getUser(tree, accounts);
                        // Keys come from the node name. Because registry names under one node are
                        // distinct, a second user with the same key cannot occur in one call.
                        users.Add(nUserId, newUser);
                    }
                }
                catch (SolroTecException e)
                {
                    s_Log.Warning("Error while reading user data", e);
                }
            }
            return users;
        }

        /// <summary>
        /// Registers the given users
        /// </summary>
        private void registerHKLMUsers(Dictionary<long, IUser> users, ref EDomainSettings settings)
		{
			foreach (IUser user in users.Values)
			{
				settings.AddHKLMUser(user);
			}
		}
		/// <summary>
		/// Registers the given users
		/// </summary>
		private void registerUsers(Dictionary<long, IUser> users, ref EDomainSettings settings)
        {
            foreach (IUser user in users.Values)
            {
                settings.AddUser(user);
            }
        }
        
        /// <summary>
        /// Gets the user with the given user id
        /// </summary>
        /// <param name="users"></param>
        /// <param name="regUsers">Settings tree with the users</param>
        /// <returns></returns>
        private IUser getCurrentUserFromUsers(FSettingsTree regUsers, Dictionary<long,IUser> users)
        {
            if (regUsers == null)
            {
                return null;
            }

            long nUserId = getCurrentUserId(regUsers);
            if (nUserId == -1)
            {
                return null;
            }
            if (!users.ContainsKey(nUserId))
            {
                return null;
            }

            return users[nUserId];
        }
        
        /// <summary>
        /// Gets the id of the current user
        /// </summary>
        /// <param name="regUsers">Settings tree with the users</param>
        /// <returns></returns>
        private long getCurrentUserId(FSettingsTree regUsers)
        {
            if (regUsers == null)
            {
                return -1;
            }

            string currentUserIdString = regUsers.GetValue("CurrentUser", null);
            if (currentUserIdString == null)
            {
                return -1;
            }

            long nCurrentUserId = -1;
            if (!long.TryParse(currentUserIdString, out nCurrentUserId))
            {
                throw new SolroTecException(string.Format("Could not parse current user setting: {0} in the registry setting {1}."
                    ,currentUserIdString
                    ,regUsers.FullName));
            }

            return nCurrentUserId;
        }

		/// <summary>
		/// Forces a reload, then deletes every numeric local-machine user subtree whose ID appears
		/// in no account's user set. Example: a map holding users 1 and 3 deletes subtree 2 and
		/// keeps any non-numeric subtree.
		/// </summary>
		private void DeleteRemovedHKLMUsers(Dictionary<IAccount, SortedSet<IUser>> users) {
			var usersTree = GetHKLMUsersTree(true);
			foreach (var userTree in usersTree.Items.OfType<FSettingsTree>()) {
				int id;
				if (Int32.TryParse(userTree.Name, out id)) {
					if (users.Values.All(l => l.All(u => u.Id != id))) {
						// It has been removed, delete it
						userTree.Delete();
					}
				}
			}
		}
		/// <summary>
		/// Same rule as DeleteRemovedHKLMUsers, applied to the current-user Users node.
		/// </summary>
		private void DeleteRemovedUsers(Dictionary<IAccount, SortedSet<IUser>> users) {
			var usersTree = getUsersTree(true);
			foreach (var userTree in usersTree.Items.OfType<FSettingsTree>()) {
				int id;
				if (Int32.TryParse(userTree.Name, out id)) {
					if (users.Values.All(l => l.All(u => u.Id != id))) {
						// It has been removed, delete it
						userTree.Delete();
					}
				}
			}
		}
		/// <summary>
		/// Compares against the map's keys, so an account subtree is deleted when no key carries
		/// its ID, even if that account had users.
		/// </summary>
		private void DeleteRemovedAccounts(Dictionary<IAccount, SortedSet<IUser>> users) {
			var accountsTree = GetAccountsTree(true);
			foreach (var accountTree in accountsTree.Items.OfType<FSettingsTree>()) {
				int id;
				if (Int32.TryParse(accountTree.Name, out id)) {
					if (users.Keys.All(a => a.AccountId != id)) {
						// It has been removed, delete it
						accountTree.Delete();
					}
				}
			}
		}

		/// <summary>
		/// Builds unpersisted leaves for the account's subtree: ICAO_ID, Name,
		/// ActiveAutoUploadAccount as 0 or 1, and EnableAlternateFilingAccount. An enabled
		/// alternate without a target throws while the list is being built.
		/// </summary>
		public List<FSettingsLeaf> GetFSettingsLeafToUpdateAccountInRegistry(IAccount account) {
			var leaves = new List<FSettingsLeaf>();

			FSettingsTree accountTree = getAccountSettingsTree(account as EAccount);

			FSettingsLeaf leafICAO = new FSettingsLeaf("ICAO_ID", account.ICAO_ID, accountTree);
			leaves.Add(leafICAO);

			FSettingsLeaf leafName = new FSettingsLeaf("Name", account.Name, accountTree);
			leaves.Add(leafName);

			FSettingsLeaf leafIsActiveAutoUploadAccount = new FSettingsLeaf("ActiveAutoUploadAccount", 0, accountTree);
			if (account.IsActiveAutoUploadAccount)
				leafIsActiveAutoUploadAccount.Value = 1;
			leaves.Add(leafIsActiveAutoUploadAccount);

			FSettingsLeaf leafEnableAlternateFilingAccount = new FSettingsLeaf("EnableAlternateFilingAccount", 0, accountTree);
			if (account.EnableAlternateFilingAccount) {
				if (account.AlternateFilingAccount == null)
					throw new ASConfigurationsException("Alternate filing account is enabled, but no account is selected");
				leafEnableAlternateFilingAccount.Value = 1;
				// The target leaf is added before the enable flag, so when the list is persisted
				// in order, the referenced ID is written before the flag that turns it on.
				leaves.Add(new FSettingsLeaf("AlternateFilingAccount", account.AlternateFilingAccount.AccountId, accountTree));
			}
			leaves.Add(leafEnableAlternateFilingAccount);

			return leaves;
		}

		/// <summary>
		/// The whole list is built before anything is persisted, so an enabled alternate with no
		/// selected account throws before any value of this account is written.
		/// </summary>
		private void UpdateAccountInRegistry(IAccount account) {

			foreach (var leaf in GetFSettingsLeafToUpdateAccountInRegistry(account)) {
				leaf.PersistValue();
			}
		}

		private void UpdateHKLMUsersInRegistry(SortedSet<IUser> users) {

			// Each user's CurrentAccount must be non-null, because its AccountId is written. The
			// three leaves go into the local-machine subtree for the user's ID.
			foreach (IUser user in users) {
				if (user.Id == 0) {
					// A user with Id 0 receives an ID from GetNewUserId, the same assignment
					// UpdateUsersInRegistry uses. The new ID is written back onto the user object.
					user.Id = GetNewUserId();
				}

				FSettingsTree userTree = getRegistryHKLMUserById(user.Id);
				FSettingsLeaf leafUserAccount = new FSettingsLeaf("CurrentAccount", user.CurrentAccount.AccountId, userTree);
				FSettingsLeaf leafPassword = new FSettingsLeaf("Password", user.EncodedPassword, userTree);
				FSettingsLeaf leafUserName = new FSettingsLeaf("UserName", user.UserName.UserName, userTree);
				leafUserAccount.PersistValue();
				leafPassword.PersistValue();
				leafUserName.PersistValue();
			}
		}
		private void UpdateUsersInRegistry(SortedSet<IUser> users) {

			foreach (IUser user in users) {
				// Id 0 marks a user that was never saved. The smallest free ID from a freshly
				// loaded Users tree is assigned, and the object is updated in place.
				if (user.Id == 0) {
					user.Id = GetNewUserId();
				}

				// Returns the existing subtree for this ID or a new child tree. The leaves below
				// are persisted into it.
				FSettingsTree userTree = getRegistryUserById(user.Id);
				FSettingsLeaf leafUserAccount = new FSettingsLeaf("CurrentAccount", user.CurrentAccount.AccountId, userTree);
				FSettingsLeaf leafPassword = new FSettingsLeaf("Password", user.EncodedPassword, userTree);
				FSettingsLeaf leafUserName = new FSettingsLeaf("UserName", user.UserName.UserName, userTree);
				leafUserAccount.PersistValue();
				leafPassword.PersistValue();
				leafUserName.PersistValue();
			}
		}

		/// <summary>
		/// Collects the account leaves for every key without persisting them and without deleting
		/// removed accounts, so the caller controls when they are written.
		/// </summary>
		public List<FSettingsLeaf> GetFSettingsLeafToUpdateOnlyAccounts(Dictionary<IAccount, SortedSet<IUser>> users) {
			var leaves = new List<FSettingsLeaf>();
			foreach (IAccount account in users.Keys) {
				foreach (var leaf in GetFSettingsLeafToUpdateAccountInRegistry(account)){
					leaves.Add(leaf);
				}
			}
			return leaves;
        }

		/// <summary>
		/// Writes the users of every account and then deletes current-user subtrees that are no
		/// longer listed. Account values are left untouched.
		/// </summary>
		public void UpdateOnlyUsers(Dictionary<IAccount, SortedSet<IUser>> users) {

			foreach (IAccount account in users.Keys) {
				UpdateUsersInRegistry(users[account]);
			}
			DeleteRemovedUsers(users);
		}

		/// <summary>
		/// Writes every account in the map and then deletes account subtrees whose IDs are not
		/// keys.
		/// </summary>
		public void UpdateOnlyAccounts(Dictionary<IAccount, SortedSet<IUser>> users) {

			foreach (IAccount account in users.Keys) {
				UpdateAccountInRegistry(account);
			}
			DeleteRemovedAccounts(users);
		}

		/// <summary>
		/// Writes the accounts and their local-machine users, and then deletes only removed
		/// local-machine users. Account subtrees missing from the map are kept.
		/// </summary>
		public void UpdateHKLMUsers(Dictionary<IAccount, SortedSet<IUser>> users) {

			foreach (IAccount account in users.Keys) {
				UpdateAccountInRegistry(account);
				UpdateHKLMUsersInRegistry(users[account]);
			}
			DeleteRemovedHKLMUsers(users);
		}
		/// <summary>
		/// Writes accounts and current-user users, then deletes removed accounts and removed users.
		/// The deletions come after all writes, and both force a reload so they see the new
		/// subtrees.
		/// </summary>
		public void UpdateUsers(Dictionary<IAccount, SortedSet<IUser>> users) {

			foreach (IAccount account in users.Keys) {
				UpdateAccountInRegistry(account);
				UpdateUsersInRegistry(users[account]);
			}
			DeleteRemovedAccounts(users);
			DeleteRemovedUsers(users);
		}

		
		/// <summary>
		/// Persists the new CurrentAccount only when GetFSettingsLeafToSetCurrentAccount returns a
		/// leaf, so a valid existing choice is never overwritten.
		/// </summary>
		public void SetCurrentAccount(IAccount account)
        {
			FSettingsLeaf leafCurrentAccount = GetFSettingsLeafToSetCurrentAccount(account);
			if (leafCurrentAccount != null)
				leafCurrentAccount.PersistValue();
		}

		/// <summary>
		/// Example: when CurrentAccount is "2" and subtree 2 exists, this returns null and leaves 2
		/// in place. When the value is empty, or subtree 2 is missing, it returns an unpersisted
		/// leaf holding account.AccountId.
		/// </summary>
		public FSettingsLeaf GetFSettingsLeafToSetCurrentAccount(IAccount account) {

			var retVal = default(FSettingsLeaf);

			FSettingsTree accountsTree = GetAccountsTree();
			string currentAccountId = accountsTree.GetValue("CurrentAccount", "");

			FSettingsLeaf leafCurrentAccount = new FSettingsLeaf("CurrentAccount", account.AccountId.ToString(), accountsTree);
			if (!String.IsNullOrEmpty(currentAccountId)) {
				FSettingsTree currentAccountTree = accountsTree.Items.OfType<FSettingsTree>().Where(e => e.Name == currentAccountId).SingleOrDefault();
				if (currentAccountTree == null) {
					retVal = leafCurrentAccount;
				}
			}
			else {
				retVal = leafCurrentAccount;
			}

			return retVal;
			
		}

		
		/// <summary>
		/// Same rule as SetCurrentAccount for the Users node. CurrentUser is written only when it
		/// is empty or points at a user subtree that does not exist, so it never replaces a valid
		/// current user.
		/// </summary>
		public void SetCurrentUser(IUser user)
        {
			FSettingsTree usersTree = getUsersTree();

			string currentUserId = usersTree.GetValue("CurrentUser", "");

			FSettingsLeaf leafCurrentUser = new FSettingsLeaf("CurrentUser", user.Id.ToString(), usersTree);

			if (!String.IsNullOrEmpty(currentUserId))
			{
				FSettingsTree currentUserTree = usersTree.Items.OfType<FSettingsTree>().Where(e => e.Name == currentUserId).SingleOrDefault();
				if (currentUserTree == null)
				{
                    leafCurrentUser.PersistValue();
				}
			}
			else
			{
                leafCurrentUser.PersistValue();
			}
        }

        /// <summary>
        /// Smallest free positive ID among the current-user user subtrees, reloading the tree
        /// first. A non-numeric subtree name throws. Example: IDs 2 and 3 give 1, because the loop
        /// starts at 1.
        /// </summary>
        private int GetNewUserId()
        {
            if (getUsersTree(true) == null)
            {
                return 1;
            }

            IEnumerable<string> namesOfExistingUsers = getUsersTree(true).Items.OfType<FSettingsTree>().Select(f => f.Name);
            if (namesOfExistingUsers == null)
            {
                return 1;
            }

            List<int> listOfIDs = new List<int>();

            foreach (string sAccountId in namesOfExistingUsers)
            {
                int nItemsAccountId;
                if (!Int32.TryParse(sAccountId, out nItemsAccountId))
                {
                    throw new Exception("Registry contains invalid user ID");
                }

                listOfIDs.Add(nItemsAccountId);
            }

            if (listOfIDs.Count > 0)
            {
                int nMaxAccountIndex = listOfIDs.OrderBy(e => e).Last();
                for (int i = 1; i <= nMaxAccountIndex; i++)
                {
                    if (!listOfIDs.Contains(i))
                        return i;
                }
                return ++nMaxAccountIndex;
            }
            else
            {
                return 1;
            }
        }

		/// <summary>
		/// Finds the local-machine user subtree whose numeric name equals the ID, after a forced
		/// reload. When none matches, it creates a new child tree named by the ID.
		/// </summary>
		private FSettingsTree getRegistryHKLMUserById(long id) {
			FSettingsTree retval = null;
			FSettingsTree users = GetHKLMUsersTree(true);

			foreach (FSettingsItem item in users.Items) {
				if (item is FSettingsTree) {
					long regUserId = -1;
					if (long.TryParse(item.Name, out regUserId)) {
						if (regUserId == id) {
							retval = item as FSettingsTree;
							break;
						}
					}
				}
			}

			if (retval == null) {
				retval = CreateNewUserSettingsTree(id, retval, users);
			}
			return retval;
		}
		/// <summary>
		/// Same lookup against the current-user Users node. Non-numeric subtree names are ignored
		/// instead of throwing.
		/// </summary>
		private FSettingsTree getRegistryUserById(long id) {
			FSettingsTree retval = null;
			FSettingsTree users = getUsersTree(true);

			foreach (FSettingsItem item in users.Items) {
				if (item is FSettingsTree) {
					long regUserId = -1;
					if (long.TryParse(item.Name, out regUserId)) {
						if (regUserId == id) {
							retval = item as FSettingsTree;
							break;
						}
					}
				}
			}

			if (retval == null) {
				retval = CreateNewUserSettingsTree(id, retval, users);
			}
			return retval;
		}

		/// <summary>
		/// Builds a child tree named by the ID under currentUsers.
		/// </summary>
		private static FSettingsTree CreateNewUserSettingsTree(long id, FSettingsTree retval, FSettingsTree currentUsers) {
			retval = new FSettingsTree(id.ToString(), currentUsers);
			return retval;
		}

		/// <summary>
		/// Points the existing CurrentUser leaf at the stored user whose UserName matches.
		/// Notifications are suppressed for the whole write, and any controller event reaching this
		/// adapter in that window is not raised again.
		/// </summary>
		public void WriteCurrentUserToRegistry(IUser user) {
			try {
				m_ShouldNotifyOnCurrentUserChanged = false;
				FSettingsTree usersTree = getCurrentUserRegistrySettings().FindNode("Users");
				string userHive = null;
				foreach (FSettingsItem item in usersTree.Items) {
					if (item is FSettingsTree) {
						FSettingsTree userTree = (FSettingsTree)item;
						string userName = userTree.GetValue("UserName", "");
						// string.Equals compares ordinally and case-sensitively, so the stored
						// UserName must match the user's full name exactly.
						if (user.UserName.UserName.Equals(userName)) {
							userHive = userTree.Name;
							break;
						}
					}
				}

				// The user must already be persisted. A user that exists only in memory throws
				// instead of being created here.
				if (String.IsNullOrEmpty(userHive))
					throw new ASConfigurationsException("Tried to set current user to a user that does not exist in the registry. User must be saved to registry before setting as active user!");
				int userId;
				if (!Int32.TryParse(userHive, out userId)) {
					throw new ASMalformedRegistryException("User node in registry must be named as an integer");
				}

				// Only an existing CurrentUser leaf is updated. Unlike SetCurrentUser, this method
				// never creates that leaf.
				var currentUserKey = usersTree.Items.Where(i => i.Name == "CurrentUser" && i.Type == FSettingsItem.ItemType.Leaf).OfType<FSettingsLeaf>().FirstOrDefault();
				if (currentUserKey == null)
					throw new ASMalformedRegistryException("CurrentUser key not found in users node in registry");
				
				currentUserKey.UpdateValue(userId.ToString());
			}
			finally {
				m_ShouldNotifyOnCurrentUserChanged = true;
			}

		}

		/// <summary>
		/// Requires the version node and a non-empty Common child. It then reads the NAV2, Border
		/// and BorderIntersection data sets and creates the GIS versioner, in that order.
		/// </summary>
		protected void initialiseCommonDataConfigurationSettings(FSettingsTree localMachineRegistrySettings, FSettingsTree commonRegistrySettings,ref EDomainSettings settings)
		{
			FSettingsTree platFormVersion = localMachineRegistrySettings.FindNode(m_PlatformVersion);

			if (platFormVersion == null || platFormVersion.Items.Count == 0)
			{
                throw new SolroTecException(String.Format("Unable to read the PPS data in the local machine registry settings. Please repair the application installation."));
			}

			FSettingsTree commonNode = platFormVersion.FindNode("Common");

			// The Common node must exist and have children. Within it, NAV2 is optional, Border and
			// BorderIntersection are required, and GIS is read without checks.
			if (commonNode == null || commonNode.Items.Count == 0)
			{
                throw new SolroTecException(String.Format("Unable to read the 'Common' node in the local machine registry settings. Please repair the application installation."));
			}

			initialiseNAVCommonSettings(commonNode, ref settings);
			initialiseBorderCommonSettings(commonNode, ref settings);
			InitializeBorderIntersectionCommonSettings(commonNode, ref settings);
			initialiseGisDataVersioner(commonNode);
		}

        /// <summary>
        /// Builds the versioner from the ActiveDataFolder and ReadyDataFolder leaves stored
        /// directly in the Common node, with a fixed mutex name. Either leaf may be null if it is
        /// absent.
        /// </summary>
        protected virtual void initialiseGisDataVersioner(FSettingsTree commonNode)
        {
            FSettingsTree gisNode = commonNode.FindNode("GIS");
            FSettingsLeaf readyNode = commonNode.FindData("ReadyDataFolder");
            FSettingsLeaf activeNode = commonNode.FindData("ActiveDataFolder");
            m_GisDataVersioner = new MDataVersioner(activeNode, readyNode, "GISVersioningMutex");
		}

		/// <summary>
		/// A missing NAV2 node leaves settings without NAV data sets. Leaves inside NAV2 are logged
		/// and skipped, and invalid subtrees are skipped through the null result.
		/// </summary>
		protected virtual void initialiseNAVCommonSettings(FSettingsTree commonNode, ref EDomainSettings settings)
		{
			m_log.DebugFormat("Initializing NAV2 connection settings");

			FSettingsTree nav = commonNode.FindNode("NAV2");

			if (nav != null)
			{
				foreach (FSettingsItem item in nav.Items)
				{
					if (item is FSettingsTree)
					{
						ENAVDataSet dataSet = readNAVRepositorySettings((FSettingsTree)item);

						if (dataSet != null)
						{
							settings.AddNAV2DataSet(dataSet);
						}
					}
					else
					{
						m_log.Warning("NAV child should be a settings tree");
					}
				}
			}
		}

		/// <summary>
		/// Name and ConnectionString must be non-empty, and all three dates must parse in the
		/// current culture. Any failure logs a warning and returns null, which the caller skips.
		/// </summary>
		protected virtual ENAVDataSet readNAVRepositorySettings(FSettingsTree node)
		{
			string name = node.GetValue("Name", "");
			if (String.IsNullOrEmpty(name))
			{
				m_log.Warning("Unable to read NAV name, skipping item");
				return null;
			}

			string connectionString = node.GetValue("ConnectionString", "");
			if (String.IsNullOrEmpty(connectionString))
			{
				m_log.Warning("Unable to read connectin string, skipping item");
				return null;
			}

			string validFrom = node.GetValue("ValidFrom", "");
			string validTo = node.GetValue("ValidTo", "");
			string created = node.GetValue("Created", "");
			DateTime validFromDT;
			DateTime validToDT;
			DateTime createdDT;

			if (DateTime.TryParse(validFrom, out validFromDT) &&
				DateTime.TryParse(validTo, out validToDT) &&
				DateTime.TryParse(created, out createdDT))
			{
				// LegacyPath defaults to "PPSNAV" followed by the data set name.
				string path = node.GetValue("LegacyPath", "PPSNAV" + name);

				// extend the valid to date to the end of that day
				validToDT = validToDT.AddDays(1).AddSeconds(-1);

				return new ENAVDataSet(name, validFromDT, validToDT, createdDT, path, connectionString);
			}

			m_log.Warning(String.Format("Ignoring invalid NAV data set. Name was: {0}, Valid from: {1}, Valid to: {2}", name, validFrom, validTo));
			return null;
		}

		/// <summary>
		/// Writes all proxy and server values to the Liveupdate node. When that node is missing,
		/// the values go to a new tree under the Configuration node. Null properties are stored as
		/// empty strings, and leaves are persisted in the listed order.
		/// </summary>
		public void UpdateLiveUpdateProxySettings(ILiveUpdateProxySettings liveUpdateSettings)
		{
			FSettingsTree configurationTree = getLocalMachineRegistrySettings().FindNode("Configuration");
			FSettingsTree liveUpdateTree = getLocalMachineRegistrySettings().FindNode("Liveupdate");
			if (liveUpdateTree == null)
			{
				liveUpdateTree = new FSettingsTree("Liveupdate", configurationTree, getLocalMachineRegistrySettings().Source);
			}

			FSettingsLeaf leafUseProxy = new FSettingsLeaf("USEPROXY", liveUpdateSettings.UseProxy, liveUpdateTree);
			FSettingsLeaf leafPort = new FSettingsLeaf("PROXYPORT", (liveUpdateSettings.ProxyPort??""), liveUpdateTree);
			FSettingsLeaf leafAddress = new FSettingsLeaf("PROXYADDRESS", (liveUpdateSettings.ProxyAddress??""), liveUpdateTree);
			FSettingsLeaf leafUser = new FSettingsLeaf("PROXYUSER", (liveUpdateSettings.ProxyUser??""), liveUpdateTree);
			// The stored value is the already encoded password. initializeLiveUpdateProxySettings
			// decodes it from Base64 when it reads the settings back.
			FSettingsLeaf leafPassword = new FSettingsLeaf("PROXYPASSWORD", (liveUpdateSettings.ProxyEncodedPassword??""), liveUpdateTree);
			FSettingsLeaf leafDownloadRootFolder = new FSettingsLeaf("DownloadRootFolder", (liveUpdateSettings.DownloadRootFolder??""), liveUpdateTree);
			FSettingsLeaf leafServerAddressNAV = new FSettingsLeaf("ServerAddressNAV", (liveUpdateSettings.ServerAddressNAV??""), liveUpdateTree);
			FSettingsLeaf leafServerAddressMET = new FSettingsLeaf("ServerAddressMET", (liveUpdateSettings.ServerAddressMET ?? ""), liveUpdateTree);
			FSettingsLeaf leafServerAddressWX = new FSettingsLeaf("ServerAddressWX", (liveUpdateSettings.ServerAddressWX ?? ""), liveUpdateTree);
			FSettingsLeaf leafNavItemListSource = new FSettingsLeaf("NavItemListSource", (liveUpdateSettings.NavItemListSource??""), liveUpdateTree);

			leafUseProxy.PersistValue();
			leafPort.PersistValue();
			leafAddress.PersistValue();
			leafUser.PersistValue();
			leafPassword.PersistValue();
			leafDownloadRootFolder.PersistValue();
			leafServerAddressNAV.PersistValue();
			leafServerAddressMET.PersistValue();
			leafServerAddressWX.PersistValue();
			leafNavItemListSource.PersistValue();
		}

		/// <summary>
		/// Runs only when a Liveupdate node exists, and otherwise the proxy settings keep their
		/// defaults. Every missing value is read as an empty string.
		/// </summary>
		private void initializeLiveUpdateProxySettings(FSettingsTree localMachineRegistrySettings, ref EDomainSettings settings) {
			FSettingsTree liveupdateTree = localMachineRegistrySettings.FindNode("Liveupdate");
			if (liveupdateTree != null) {
				settings.LiveUpdateProxySettings.UseProxy = liveupdateTree.GetValue("USEPROXY", "");
				settings.LiveUpdateProxySettings.ProxyPort = liveupdateTree.GetValue("PROXYPORT", "");
				settings.LiveUpdateProxySettings.ProxyAddress = liveupdateTree.GetValue("PROXYADDRESS", "");
				settings.LiveUpdateProxySettings.ProxyUser = liveupdateTree.GetValue("PROXYUSER", "");
				// PROXYPASSWORD is stored as Base64 and decoded here as UTF-8. Text that is not
				// valid Base64 makes Convert.FromBase64String throw FormatException, which escapes
				// CreateDomainSettings.
				settings.LiveUpdateProxySettings.ProxyPassword = Encoding.UTF8.GetString(Convert.FromBase64String(liveupdateTree.GetValue("PROXYPASSWORD", "")));
				settings.LiveUpdateProxySettings.DownloadRootFolder = liveupdateTree.GetValue("DownloadRootFolder", "");
				settings.LiveUpdateProxySettings.ServerAddressNAV = liveupdateTree.GetValue("ServerAddressNAV", "");
				settings.LiveUpdateProxySettings.ServerAddressMET = liveupdateTree.GetValue("ServerAddressMET", "");
				settings.LiveUpdateProxySettings.ServerAddressWX = liveupdateTree.GetValue("ServerAddressWX", "");
				settings.LiveUpdateProxySettings.NavItemListSource = liveupdateTree.GetValue("NavItemListSource", "");
			}
		}

		/// <summary>
		/// Runs only when an AviationCloud node exists. Each value falls back to a built-in default
		/// when its leaf is missing.
		/// </summary>
		private void initializeAviationCloudSettings(ref EDomainSettings settings)
		{
			var aviationCloudTree = GetAviationCloudTree();
			if (aviationCloudTree != null) {
				settings.AviationCloudAddress = aviationCloudTree.GetValue("ServiceAddress", "https://services.automatedflightservices.com");
				settings.AviationCloudTestAddress = aviationCloudTree.GetValue("TestServiceAddress", "https://testservices.automatedflightservices.com");
				settings.AviationCloudPasswordString = aviationCloudTree.GetValue("Password", "<AVIATION_CLOUD_PASSWORD>");
				settings.AviationCloudUserName = aviationCloudTree.GetValue("PartnerIntegrationName", "SelnoTix");
				settings.AviationCloudTimeOut = 0;

				if (settings.AviationCloudTimeOut == 0) // Fall back to 3 minutes 
					settings.AviationCloudTimeOut = 180;
			}
		}

		private FSettingsTree GetAviationCloudTree() {
			var localMachineRegistrySettings = getLocalMachineRegistrySettings();
			var tree = localMachineRegistrySettings.FindNode("AviationCloud", true);
			return tree;
		}

		/// <summary>
		/// Copies the SQL role, server, user, password and connection string from the InstallRoot
		/// found from the install root. Missing leaves become empty strings, and nothing is set
		/// when no node is found.
		/// </summary>
		private void initializeSqlServerSettings(ref EDomainSettings settings)
		{
			var installRootTree = GetInstallRootTree();
			if (installRootTree != null) {
				settings.SqlServerSettings.Role = installRootTree.GetValue("SqlRole", "");
				settings.SqlServerSettings.Servername = installRootTree.GetValue("SqlServerName", "");
				settings.SqlServerSettings.Username = installRootTree.GetValue("SqlUserName", "");
				settings.SqlServerSettings.Password = installRootTree.GetValue("SqlPassword", "");
				settings.SqlServerSettings.ConnectionString = installRootTree.GetValue("SqlConnectionStringToSQL", "");
			}
		}

		/// <summary>
		/// Writes to the same InstallRoot lookup that initializeSqlServerSettings reads. Null
		/// properties are stored as empty strings.
		/// </summary>
		public void UpdateSqlServerSettings(ISqlServerSettings sqlServerSettings)
		{

			FSettingsTree installRootTree = GetInstallRootTree();

			FSettingsLeaf leafRole = new FSettingsLeaf("SqlRole", (sqlServerSettings.Role??""), installRootTree); 
			FSettingsLeaf leafServer = new FSettingsLeaf("SqlServerName", (sqlServerSettings.Servername??""), installRootTree); 
			FSettingsLeaf leafUserName = new FSettingsLeaf("SqlUserName", (sqlServerSettings.Username??""), installRootTree); 
			FSettingsLeaf leafPassword = new FSettingsLeaf("SqlPassword", (sqlServerSettings.Password??""), installRootTree); 
			FSettingsLeaf leafConnectionString = new FSettingsLeaf("SqlConnectionStringToSQL", (sqlServerSettings.ConnectionString??""), installRootTree); 

			leafRole.PersistValue();
			leafServer.PersistValue();
			leafUserName.PersistValue();
			leafPassword.PersistValue();
			leafConnectionString.PersistValue();

		}

		/// <summary>
		/// Requires a non-empty Border node and throws otherwise. Leaves inside it are ignored, and
		/// each subtree is passed to readBorderRepositorySettings.
		/// </summary>
		protected virtual void initialiseBorderCommonSettings(FSettingsTree commonNode, ref EDomainSettings settings)
		{
			FSettingsTree border = commonNode.FindNode("Border");

			if (border == null || border.Items.Count == 0)
			{
                throw new SolroTecException(String.Format("Unable to read the Border data in the local machine registry settings. Please repair the application installation."));
			}

				foreach (FSettingsItem item in border.Items)
				{
					if (item is FSettingsTree)
					{
						readBorderRepositorySettings((FSettingsTree)item, ref settings);
					}
				}
		}

		/// <summary>
		/// A data set without Name or ConnectionString is skipped silently. A missing ValidFrom
		/// means now, a missing ValidTo or the text "Open" means DateTime.MaxValue, and Created
		/// defaults to ValidFrom. The path passed to EBorderDataSet is always empty.
		/// </summary>
		protected virtual void readBorderRepositorySettings(FSettingsTree node, ref EDomainSettings settings)
		{
			string name = node.GetValue("Name", "");
			if (String.IsNullOrEmpty(name))
			{
				return;
			}

			string connectionString = node.GetValue("ConnectionString", "");
			if (String.IsNullOrEmpty(connectionString))
			{
				return;
			}

			// The default is written in the invariant culture, while TryParse reads with the
			// current culture. An unparsable value falls back to DateTime.Now.
			string validFrom = node.GetValue("ValidFrom", DateTime.Now.ToString(CultureInfo.InvariantCulture));
			string validTo = node.GetValue("ValidTo", "Open");

			DateTime validFromDT;
			if (!DateTime.TryParse(validFrom, out validFromDT))
				validFromDT = DateTime.Now;

			DateTime validToDT = DateTime.MaxValue;
			if (validTo != "Open")
				DateTime.TryParse(validTo, out validToDT);

			// Created defaults to the parsed ValidFrom, formatted in the invariant culture. If it
			// fails to parse, createdDT becomes validFromDT.
			DateTime createdDT; if (!DateTime.TryParse(node.GetValue("Created", validFromDT.ToString(CultureInfo.InvariantCulture)), out createdDT))
				createdDT = validFromDT;

			var sqlServerSettings = new EBorderDataSet(name, validFromDT, validToDT, createdDT, "", connectionString);
			settings.AddBorderDataSet(sqlServerSettings);
		}

		/// <summary>
		/// Requires a non-empty BorderIntersection node and throws otherwise. Only its subtrees are
		/// read.
		/// </summary>
		protected virtual void InitializeBorderIntersectionCommonSettings(FSettingsTree commonNode, ref EDomainSettings settings)
		{
			FSettingsTree intersection = commonNode.FindNode("BorderIntersection");

			if (intersection == null || intersection.Items.Count == 0)
			{
                throw new SolroTecException("Unable to read border intersection data in the local machine registry settings. Please repair the application installation.");
			}

			foreach (FSettingsItem item in intersection.Items)
			{
				if (item is FSettingsTree)
				{
					ReadBorderIntersectionRepositorySettings((FSettingsTree)item, ref settings);
				}
			}
		}

		/// <summary>
		/// Name, Directory and ConnectionString must all be non-empty. Otherwise the data set is
		/// skipped without a warning.
		/// </summary>
		protected virtual void ReadBorderIntersectionRepositorySettings(FSettingsTree node, ref EDomainSettings settings)
		{
			string name = node.GetValue("Name", "");
			if (String.IsNullOrEmpty(name))
			{
				return;
			}
			string directory = node.GetValue("Directory", "");
			if (String.IsNullOrEmpty(directory))
			{
				return;
			}

			string connectionString = node.GetValue("ConnectionString", "");
			if (String.IsNullOrEmpty(connectionString))
			{
				return;
			}

			var sqlServerSettings = new EBorderIntersectionDataSet(name, directory, connectionString);
			settings.AddBorderInterSectionDataSet(sqlServerSettings);
		}



        /// <summary>
        /// The key name must be a numeric ID, and Name and ICAO_ID must be non-empty. Violations
        /// throw SolroTecException, the one type tolerant mode catches.
        /// </summary>
        protected virtual EAccount getAccount(FSettingsTree accountItem, string sharedPathBase)
        {
            long nAccountId = -1;

            if (accountItem == null || string.IsNullOrEmpty(accountItem.Name) || !long.TryParse(accountItem.Name, out nAccountId))
            {
                throw new SolroTecException(String.Format("Illegal account format in registry node {0}. Please repair the application installation.", accountItem.Name));
            }

            string accountName = accountItem.GetValue("Name", "");
            string accountIcao = accountItem.GetValue("ICAO_ID", "");
            bool isActiveAutoUploadAccount = false;

			// Only a value read as exactly "1" marks the account as active for auto upload. A
			// missing value defaults to "0".
			string autoUploadAccount = accountItem.GetValue("ActiveAutoUploadAccount", "0");
            if (!string.IsNullOrEmpty(autoUploadAccount) && autoUploadAccount.Equals("1"))
            {
                isActiveAutoUploadAccount = true;
			}

			if (String.IsNullOrEmpty(accountName) || String.IsNullOrEmpty(accountIcao))
            {
                throw new SolroTecException(String.Format("Illegal account format in registry node {0}. Please repair the application installation.", accountItem.Name));
            }

            // Example: a base of D:\Shared and an ICAO_ID of ABCD give the folder D:\Shared\ABCD.
            // An empty base leaves only the ICAO ID as a relative path.
            ASDirectory accountPath = new ASDirectory(Path.Combine(sharedPathBase, accountIcao));

            return new EAccount(
                nAccountId,
                accountIcao,
                accountName,
                accountPath,
				isActiveAutoUploadAccount);
        }

		/// <summary>
		/// For every installed EAccount, sets EnableAlternateFilingAccount and, when one is
		/// configured, AlternateFilingAccount. Exceptions from GetAlternateFilingAccount propagate
		/// and end the loop.
		/// </summary>
		private void ConfigureAlternateFilingAccounts(EDomainSettings settings) {

			foreach (EAccount account in settings.GetInstalledAccounts().OfType<EAccount>()) {
				var altAccount = GetAlternateFilingAccount(account, settings);
				if (altAccount != null) {
					account.AlternateFilingAccount = altAccount;
					account.EnableAlternateFilingAccount = true;
				}
				else
				{
					account.EnableAlternateFilingAccount = false;
				}
			}
		}


		/// <summary>
		/// Gets an IUser object based on the given settings tree
		/// </summary>
		/// <param name="userTree"></param>
		/// <returns></returns>
		protected virtual IUser getUser(FSettingsTree userTree, Dictionary<long,IAccount> installedAccounts)
        {
            if (userTree == null || userTree.FindData("UserName") == null)
            {
                throw new SolroTecException(String.Format("Unable to read the user specific data in the common registry settings. Please repair the application installation."));
            }

            string sFullUserName = userTree.FindData("UserName").GetStringValue();

            // At least 4 characters are required, because the name is split into a 3-character
            // prefix and the remainder. Example: "ABCDEF" gives "ABC" and "DEF".
            if (sFullUserName.Length < 4)
            {
                throw new SolroTecException(String.Format("Invalid user specific data found in the common registry settings (UserName less than 4 characters). Please repair the application installation."));
            }

            EUserName userName = new EUserName(sFullUserName.Substring(0, 3), sFullUserName.Substring(3));

            string userPassword = userTree.FindData("Password").GetStringValue();

            // A leading "#" marks a Base64 value. The marker is removed and the rest is decoded as
            // UTF-8, while other passwords are used exactly as stored.
            if (userPassword.StartsWith("#"))
            {
                userPassword = userPassword.Substring(1);
                byte[] data = Convert.FromBase64String(userPassword);
                userPassword = Encoding.UTF8.GetString(data);
            }

            long nUserId = -1;

            if (!long.TryParse(userTree.Name, out nUserId))
            {
                throw new SolroTecException(String.Format("Invalid user specific data found in the common registry settings (UserId not numeric). Please repair the application installation."));
            }

			// A missing CurrentAccount defaults to account 1. An empty, non-numeric or uninstalled
			// account ID leaves userAccount null.
			string sUserAccountId = userTree.GetValue("CurrentAccount", "1");

            long nUserAccountId = -1;

            IAccount userAccount = null;

            if (string.IsNullOrEmpty(sUserAccountId) || !long.TryParse(sUserAccountId, out nUserAccountId) || !installedAccounts.ContainsKey(nUserAccountId))
            {
                s_Log.WarningFormat(String.Format("Unable to find account {0} for user {1}", nUserAccountId, nUserId));
            }
            else
            {
                userAccount = installedAccounts[nUserAccountId];
            }

			return new EUser(nUserId, userName, userPassword, userAccount);
        }

        /// <summary>
        /// Returns the cached common root, fetching it from the controller on first use or on
        /// request. The "as" cast gives null for a non-tree object.
        /// </summary>
        protected virtual FSettingsTree getCurrentUserRegistrySettings(bool bForceReload = false)
        {
            if (bForceReload || m_CurrentUserRegistrySettings == null)
            {
				m_CurrentUserRegistrySettings = FSettingsController.Instance().CommonSettings as FSettingsTree;
            }
            return m_CurrentUserRegistrySettings;
        }
        /// <summary>
        /// Returns the cached install root, fetching it from the controller on first use or on
        /// request. Callers that reload here see values written since the last fetch.
        /// </summary>
        protected virtual FSettingsTree getLocalMachineRegistrySettings(bool bForceReload = false)
        {
            if (bForceReload || m_LocalMachineRegistrySettings == null)
            {
                m_LocalMachineRegistrySettings = FSettingsController.Instance().InstallSettings as FSettingsTree;
            }
            return m_LocalMachineRegistrySettings;
        }

        
		/// <summary>
        /// Parses a boolean from the leaf. Returns the default value if the leaf is missing, empty or unparsable.
        /// </summary>
		private bool getBoolValueFromSettingsLeaf(FSettingsLeaf leaf, bool defaultValue)
		{
			bool retval = defaultValue;

			if (leaf != null && leaf.Value != null)
			{
				string val = leaf.Value.ToString();
				if (string.IsNullOrEmpty(val))
					return defaultValue;
				bool tmpval;
				if (bool.TryParse(val, out tmpval))
				{
					retval = tmpval;
				}
			}

			return retval;
		}

		/// <summary>
		/// The result is false only for a missing, empty or unparsable leaf. A missing Legacy node
		/// throws from GetLegacySettings instead.
		/// </summary>
		public bool GetShouldCheckIfFlightsWereDownloadedBeforeUpload()
		{
			bool retval = false;

			FSettingsTree settings = GetLegacySettings();

			if (settings != null)
			{
				FSettingsLeaf leave = settings.FindData("CheckIfFlightsWereDownloadedBeforeUpload");
				retval = getBoolValueFromSettingsLeaf(leave, retval);
			}

			return retval;
		}

		/// <summary>
		/// Same rules as GetShouldCheckIfFlightsWereDownloadedBeforeUpload, applied to the
		/// UseNewRouteGenerator leaf.
		/// </summary>
		public bool GetShouldUseNewRouteGenerator()
		{
			bool retval = false;

			FSettingsTree mainNode = GetLegacySettings();

			if (mainNode != null)
			{
				FSettingsLeaf leave = mainNode.FindData("UseNewRouteGenerator");
				retval = getBoolValueFromSettingsLeaf(leave, retval);
			}

			return retval;
		}

		/// <summary>
		/// Searches the current-user root for a Legacy node and throws a high-severity
		/// ASSettingsException when none exists.
		/// </summary>
		private FSettingsTree GetLegacySettings()
		{
			FSettingsTree legacyNode = getCurrentUserRegistrySettings().FindNode("Legacy", true);
			if (legacyNode == null)
				throw new ASSettingsException(SeverityLevel.High, "Legacy settings missing", null);
			return legacyNode;
		}

		/// <summary>
		/// Passes the call to the versioner built during CreateDomainSettings. Calling this before
		/// that method has run fails, because the field is still null.
		/// </summary>
		public DataVersion GetActiveDataVersion()
        {
			return m_GisDataVersioner.GetActiveVersion();
        }

        /// <summary>
        /// Reads the cached current-user root directly and returns 10 when the value is missing.
        /// GetNumericValue throws ArgumentNullException if the root was never loaded.
        /// </summary>
        public int GetInfoWarningBannerAutoTimeoutSeconds()
        {
		   return GetNumericValue(m_CurrentUserRegistrySettings, "InfoWarningBannerAutoTimeoutSeconds", false, 10);
        }

		/// <summary>
		/// Gets the current application name
		/// </summary>
		public string GetCurrentAppName() {
			string retVal = "";
			FSettingsTree versionNode = GetCurrentVersionSettings();
			if (versionNode != null) {
				FSettingsTree installNode = versionNode.FindNode("InstallRoot");
				if (installNode != null) {
					FSettingsLeaf appNameLeaf = installNode.FindData("AppName");
					if (appNameLeaf != null) {
						retVal = appNameLeaf.Value.ToString();
					}
				}
			}
			return retVal;
		}

		/// <summary>
		/// Reads AppVersion from the Install child of the current version node, and returns "" when
		/// Install is absent.
		/// </summary>
		public string GetCurrentAppVersionNumber() {
			string retVal = "";
			FSettingsTree versionNode = GetCurrentVersionSettings();
			if (versionNode != null) {
				FSettingsTree installNode = versionNode.FindNode("Install");
				if (installNode != null) {
					retVal = installNode.FindData("AppVersion").Value.ToString();
					FSettingsLeaf appNameLeaf = installNode.FindData("AppVersion");
					if (appNameLeaf != null) {
						retVal = appNameLeaf.Value.ToString();
					}
				}
			}
			return retVal;
		}

		/// <summary>
		/// Get the settings tree for CurrentVersion
		/// </summary>
		/// <returns></returns>
		private FSettingsTree GetCurrentVersionSettings() {
			var localMachineRegistrySettings = getLocalMachineRegistrySettings();
			var Node = localMachineRegistrySettings.FindNode(localMachineRegistrySettings.GetValue("CurrentVersion", ""), false);
			if (Node == null)
				throw new ASSettingsException(SeverityLevel.High, "CurrentVersion settings missing", null);
			return Node;
		}

		/// <summary>
		/// With no RunwayAnalysis node, this writes an enabled flag and returns true, so a first
		/// read creates the node. Otherwise a positive RWAIsEnabled means enabled, and a missing
		/// value means disabled.
		/// </summary>
		public bool ReadRWAIsEnabled()
		{
			var runwayAnalysisTree = m_CurrentUserRegistrySettings.FindNode("RunwayAnalysis", true);
			if (runwayAnalysisTree == null)
			{
				WriteRWAIsEnabled(true);
				return true;
			}
			return GetBinaryValue(runwayAnalysisTree, "RWAIsEnabled");

		}

		/// <summary>
		/// Creates Modules and then RunwayAnalysis under it, persisting each before the DWORD leaf
		/// is written, when no RunwayAnalysis node can be found from the root.
		/// </summary>
		public void WriteRWAIsEnabled(bool bIsEnabled)
		{
			var runwayAnalysisTree = m_CurrentUserRegistrySettings.FindNode("RunwayAnalysis", true);

			if (runwayAnalysisTree == null)
			{
				var modulesTree = m_CurrentUserRegistrySettings.FindNode("Modules", true);
				if (modulesTree == null)
				{
					modulesTree = new FSettingsTree("Modules", m_CurrentUserRegistrySettings);
					modulesTree.PersistValue();
				}

				runwayAnalysisTree = modulesTree.FindNode("RunwayAnalysis", true);
				if (runwayAnalysisTree == null)
				{
					runwayAnalysisTree = new FSettingsTree("RunwayAnalysis", modulesTree);
					runwayAnalysisTree.PersistValue();
				}

			}

			var rwaNode = new FSettingsLeaf("RWAIsEnabled", bIsEnabled ? 1 : 0, RegistryValueKind.DWord, runwayAnalysisTree);
			rwaNode.PersistValue();
		}
		/// <summary>
		/// Same lookup as getAccountSettingsTree, but a new tree is built without the root's
		/// Source. GetAlternateFilingAccount uses this version.
		/// </summary>
		private FSettingsTree GetAccountSettingsTree(EAccount account) {
			var tree = GetAccountsTree();
			FSettingsTree accountTree = GetAccountsTree().Items.Where(f => f.Name == account.AccountId.ToString()).OfType<FSettingsTree>().FirstOrDefault();
			if (accountTree != null)
				return accountTree;

			return new FSettingsTree(account.AccountId.ToString(), GetAccountsTree());
		}

		/// <summary>
		/// Writes every auto-upload setting to the AutoUpload node, with booleans and numbers as
		/// DWORD and enums and hours as strings.
		/// </summary>
		public void SaveAutoUploadSettings(IDomainSettings settings)
		{
			var uploadTree = GetAutoUploadTree();

			new FSettingsLeaf("AcceptNoWind", settings.AutoUploadAcceptNoWind, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("CleanOrphanedCBFlightS", settings.AutoCleanOrphanedCBFlight, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("EnableOptimumFLAlternates", settings.AutoUploadEnableOptimumFLAlternates, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("NextlegUnknownNoTankering", settings.AutoUploadNextlegUnknownNoTankering, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("AllowPaxOffload", settings.AutoUploadAllowPaxOffload, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("AllowCargoOffload", settings.AutoUploadAllowCargoOffload, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("AllowUnderfuel", settings.AutoUploadAllowUnderfuel, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("AllowDCTRoutes", settings.AutoUploadAllowDCTRoutes, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("AllowNonValidRoute", settings.AutoUploadAllowNonValidRoute, RegistryValueKind.DWord, uploadTree).PersistValue();
			// The enum-typed settings are written as their names, the string form the readers take.
			new FSettingsLeaf("AllowRouteUploadType", settings.AutoUploadAllowRouteUploadType, RegistryValueKind.String, uploadTree).PersistValue();
			new FSettingsLeaf("UseRouteFromType", settings.AutoUploadUseRouteFromType, RegistryValueKind.String, uploadTree).PersistValue();
			new FSettingsLeaf("UseAlternateRouteFromType", settings.AutoUploadUseAlternateRouteFromType, RegistryValueKind.String, uploadTree).PersistValue();
			new FSettingsLeaf("AutoUploadFilter", settings.AutoUploadFilter, RegistryValueKind.String, uploadTree).PersistValue();
			// The time span is converted back to whole minutes, so it matches the minutes that
			// initializeAutoUploadSettings reads.
			new FSettingsLeaf("LatestUpdateMinutes", (int)settings.AutoUploadLatestUploadTimeBeforeSTD.In<Minute>(), RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("CargoDifference", settings.AutoUploadCargoDifference, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("ZeroFuelMassDifference", settings.AutoUploadZeroFuelMassDifference, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("PaxDifference", settings.AutoUploadPaxDifference, RegistryValueKind.DWord, uploadTree).PersistValue();
			new FSettingsLeaf("UploadHours", settings.AutoUploadHours, RegistryValueKind.String, uploadTree).PersistValue();
			new FSettingsLeaf("OptimizeRouteHours", settings.AutoOptimizeRouteHours, RegistryValueKind.String, uploadTree).PersistValue();
			new FSettingsLeaf("ATCFilingHoursPriorSTD", settings.AutoUploadATCFilingHoursPriorSTD, RegistryValueKind.String, uploadTree).PersistValue();

			// With no default account, 0 is stored. On the next read, SetDefaultAutoUploadAccount
			// finds no account with ID 0 unless one exists, logs a warning and leaves the default
			// null.
			long actId = 0;
			if (settings.DefaultAutoUploadAccount != null)
				actId = settings.DefaultAutoUploadAccount.AccountId;
			new FSettingsLeaf("DefaultScheduledFlightsUploadAccount", actId, RegistryValueKind.DWord, uploadTree).PersistValue();


		}

		/// <summary>
		/// Reloads the current-user root before writing, so the banner timeout goes into the
		/// current tree, and the cached field is replaced.
		/// </summary>
		public void SaveUserSpecificSettings(IDomainSettings settings)
		{
			var userSettingsTree = getCurrentUserRegistrySettings(true);

			new FSettingsLeaf("InfoWarningBannerAutoTimeoutSeconds", settings.InfoWarningBannerAutoTimeoutSeconds, RegistryValueKind.DWord, userSettingsTree).PersistValue();
		}

		/// <summary>
		/// Persists the leaf built by GetFSettingsLeafToSaveInstallRootSettings at once.
		/// </summary>
		public void SaveInstallRootSettings(IDomainSettings settings)
		{
			GetFSettingsLeafToSaveInstallRootSettings(settings).PersistValue();

		}

		/// <summary>
		/// Returns an unpersisted SharedDataPath leaf for the InstallRoot found from the install
		/// root, so callers can persist it together with other leaves.
		/// </summary>
		public FSettingsLeaf GetFSettingsLeafToSaveInstallRootSettings(IDomainSettings settings) {
			var tree = GetInstallRootTree();

			return new FSettingsLeaf("SharedDataPath", settings.SharedDataPath.Path, RegistryValueKind.String, tree);
		}

		/// <summary>
		/// Returns the stored CurrentUser ID, or -1 when none is set. A non-numeric stored value
		/// throws SolroTecException.
		/// </summary>
		public long ReadCurrentUserId() {
			var tree = getUsersTree();
			return getCurrentUserId(tree);
		}
    }
}
