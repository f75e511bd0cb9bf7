/*
 * Builds a complete installation in the registry and checks what MRegistrySettingsAdapter and the
 * started application read from it. HKLM gets the version, install root, NAV2 and border data
 * sets, one account and the auto upload choices; HKCU gets one saved user. Tests either go through
 * StartApplication and EApplication.GenericInstance or create adapters directly; both read the
 * same keys, so a change a test makes to the registry shows in the next settings built. Some tests
 * remove parts of the installation to see it refused, and others write files in program data
 * folders, removing only the folders they created. Dispose deletes the HKLM tree, the HKCU keys
 * the tests may write and the temporary shared data folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using Microsoft.Win32;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.Configurations.Mediator.Settings;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using Xunit;

namespace SelnoTix.Tests.DomainConfigurations
{
    /// <summary>
    /// Writes an installation to HKLM\SOFTWARE\SELNOTIX and its users to HKCU\SOFTWARE\SELNOTIX\Users,
    /// as the installer and the wizards leave them, and removes both afterwards. Runs in the
    /// collection of the 029 registry tests, which remove HKCU\SOFTWARE\SELNOTIX when they made it.
    /// </summary>
    [Collection("Test collection for SelnoTix.Tests.ConfigurationsFoundation.RegistrySettingsTests")]
    public class DomainSettingsTests : IDisposable
    {
        /// <summary>
        /// Used below both HKLM and HKCU.
        /// </summary>
        private const string Vendor = @"SOFTWARE\SELNOTIX";
        private readonly string shared = Path.Combine(Path.GetTempPath(), "p028", Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Records whether the HKCU vendor key was already there, so Dispose removes the whole key
        /// only when this test created it.
        /// </summary>
        private readonly bool userVendorKeyExisted;

        public DomainSettingsTests()
        {
            // Checked before anything is written, since the constructor creates the Users key
            // below it.
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Vendor))
                userVendorKeyExisted = key != null;
            Directory.CreateDirectory(Path.Combine(shared, "EDDF"));
            using (RegistryKey root = Registry.LocalMachine.CreateSubKey(Vendor))
            {
                // CurrentVersion names the subkey holding Install, InstallRoot and Common;
                // deleting it makes even uninitialized settings fail.
                root.SetValue("CurrentVersion", "8.0");
                // Read back by GetCurrentAppVersionNumber.
                root.CreateSubKey(@"8.0\Install").SetValue("AppVersion", "8.1.2");
                using (RegistryKey install = root.CreateSubKey(@"8.0\InstallRoot"))
                {
                    install.SetValue("AppName", "FlightPlanning");
                    install.SetValue("SharedDataPath", shared);
                    install.SetValue("SqlServerName", "localhost");
                    // Stored as a DWORD and read as the number 40, while the density is stored as
                    // a string and parsed to 6.75.
                    install.SetValue("MaxIcingPercentage", 40, RegistryValueKind.DWord);
                    install.SetValue("JetFuelDensityLbsPerUsGallon", "6.75");
                }
                // Two NAV2 sets with adjoining validity ranges; the tests pick the second for a
                // date inside its range and the first for a date inside the first range.
                using (RegistryKey nav = root.CreateSubKey(@"8.0\Common\NAV2\1"))
                {
                    nav.SetValue("Name", "2401");
                    nav.SetValue("ConnectionString", "Data Source=.;AttachDbFilename=/data/nav2401.mdf");
                    nav.SetValue("ValidFrom", "2024-01-25");
                    nav.SetValue("ValidTo", "2024-02-21");
                    nav.SetValue("Created", "2024-01-20");
                }
                using (RegistryKey nav = root.CreateSubKey(@"8.0\Common\NAV2\2"))
                {
                    nav.SetValue("Name", "2402");
                    nav.SetValue("ConnectionString", "Data Source=.;AttachDbFilename=/data/nav2402.mdf");
                    nav.SetValue("ValidFrom", "2024-02-22");
                    nav.SetValue("ValidTo", "2024-03-20");
                    nav.SetValue("Created", "2024-02-15");
                }
                // The Border entry has only a start of validity; removing the whole Border key
                // makes CreateDomainSettings fail.
                using (RegistryKey border = root.CreateSubKey(@"8.0\Common\Border\1"))
                {
                    border.SetValue("Name", "World");
                    border.SetValue("ConnectionString", "Data Source=.;Initial Catalog=Border");
                    border.SetValue("ValidFrom", "2020-01-01");
                }
                // Its connection string becomes BorderIntersectionConnectionString.
                using (RegistryKey intersection = root.CreateSubKey(@"8.0\Common\BorderIntersection\1"))
                {
                    intersection.SetValue("Name", "World");
                    intersection.SetValue("Directory", "GIS");
                    intersection.SetValue("ConnectionString", "Data Source=.;Initial Catalog=GIS");
                }
                // Account 1; its folder is the shared data path plus its ICAO_ID, and the ICAO
                // lookup ignores case.
                using (RegistryKey account = root.CreateSubKey(@"Accounts\1"))
                {
                    account.SetValue("Name", "Frankfurt Air");
                    account.SetValue("ICAO_ID", "EDDF");
                    account.SetValue("ActiveAutoUploadAccount", "1");
                }
                using (RegistryKey upload = root.CreateSubKey("AutoUpload"))
                {
                    // AllowNonValidRoute = 1 reads as RouteUploadTypeSettings.Standard, and
                    // DefaultScheduledFlightsUploadAccount = 1 makes account 1 the default auto
                    // upload account.
                    upload.SetValue("AllowNonValidRoute", 1, RegistryValueKind.DWord);
                    upload.SetValue("UseRouteFromType", "DynamicAndCompany");
                    upload.SetValue("LatestUpdateMinutes", "45");
                    upload.SetValue("DefaultScheduledFlightsUploadAccount", 1, RegistryValueKind.DWord);
                }
            }
            using (RegistryKey users = Registry.CurrentUser.CreateSubKey(Vendor + @"\Users"))
            {
                // CurrentUser holds the number of the user subkey, here "1".
                users.SetValue("CurrentUser", "1");
                using (RegistryKey user = users.CreateSubKey("1"))
                {
                    user.SetValue("UserName", "FRAanna");
                    // Passwords are kept as "#" plus Base64 of their UTF-8 bytes; the settings
                    // return the plain text.
                    user.SetValue("Password", "#" + Convert.ToBase64String(Encoding.UTF8.GetBytes("s3cret")));
                    user.SetValue("CurrentAccount", "1");
                }
            }
        }

        /// <summary>
        /// The program's start. The running application keeps the settings it built; started
        /// anew, it reads this test's installation.
        /// </summary>
        private static void StartApplication()
        {
            EApplication.StartApplication(new MManagerFactory());
            EApplication.StartApplication(MManagerFactory.Instance);
        }

        public void Dispose()
        {
            // The false argument makes a missing key no error, so Dispose also works after a test
            // removed parts itself.
            Registry.LocalMachine.DeleteSubKeyTree(Vendor, false);
            Registry.CurrentUser.DeleteSubKeyTree(Vendor + @"\Modules", false);
            Registry.CurrentUser.DeleteSubKeyTree(Vendor + @"\Legacy", false);
            // If the vendor key existed before, only Users is removed; otherwise the whole vendor
            // key goes.
            Registry.CurrentUser.DeleteSubKeyTree(userVendorKeyExisted ? Vendor + @"\Users" : Vendor, false);
            // Tests that delete the shared folder create it again, so this delete finds it.
            Directory.Delete(shared, true);
        }

        // The program starts the application with its factory; the settings manager is
        // found, builds the domain settings from both registry trees, and a user saved through them
        // is in the settings built after the registry change.
        [Fact]
        public void ApplicationSettingsComeFromTheRegistryAndSavedUsersComeBack()
        {
            StartApplication();
            IGenericManagersRepository repository = EApplication.GenericInstance;
            IDomainSettings settings = repository.ApplicationSettings;
            // Registers the user manager in the repository; without this, ResolveManager would not
            // return it for IUserManager.
            SelnoTix.Domain.Configurations.Mediator.User.MUserManager.CreateManagerInstance(repository);
            Assert.IsType<SelnoTix.Domain.Configurations.Mediator.User.MUserManager>(repository.ResolveManager(typeof(SelnoTix.Domain.Configurations.Adapters.User.IUserManager)));

            Assert.IsType<EDomainSettings>(settings);
            Assert.Equal(shared, settings.SharedDataPath.Path);
            IAccount account = Assert.Single(settings.GetInstalledAccounts());
            Assert.Equal("EDDF", account.ICAO_ID);
            Assert.Equal(Path.Combine(shared, "EDDF"), account.Path.Path);
            // The same account instance, not an equal copy, is the default auto upload account and
            // the current user's account.
            Assert.Same(account, settings.DefaultAutoUploadAccount);
            Assert.Equal("FRAanna", settings.CurrentUser.UserNameString);
            Assert.Equal("s3cret", settings.CurrentUser.Password);
            Assert.Same(account, settings.CurrentUser.CurrentAccount);
            Assert.Equal(RouteUploadTypeSettings.Standard, settings.AutoUploadAllowRouteUploadType);
            Assert.Equal(UseRouteFromTypeSettings.DynamicAndCompany, settings.AutoUploadUseRouteFromType);
            Assert.Equal(45, (int)settings.AutoUploadLatestUploadTimeBeforeSTD.In<SelnoTix.Utility.ASUnits.Time.Minute>());
            Assert.Equal("localhost", settings.SqlServerSettings.Servername);
            // With a null first argument, the date alone chooses the set whose range contains it,
            // here the second.
            Assert.Equal("Data Source=.;AttachDbFilename=/data/nav2402.mdf", settings.GetNAV2ConnectionString(null, new DateTime(2024, 3, 1)));
            Assert.Equal("/data/nav2401.mdf", settings.GetNAVDatabaseFilename(settings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(new DateTime(2024, 2, 1))).Path);
            Assert.Equal("Data Source=.;Initial Catalog=Border", settings.GetBorderConnectionString());
            Assert.Equal("Data Source=.;Initial Catalog=GIS", settings.BorderIntersectionConnectionString);

            // A new user is given id 0; UpdateRegistryUsers writes it to subkey 2, the next after
            // the existing user 1.
            settings.AddUser(new EUser(0, new EUserName("FRAbert"), "pw", account));
            settings.UpdateRegistryUsers();
            using (RegistryKey user = Registry.CurrentUser.OpenSubKey(Vendor + @"\Users\2"))
                Assert.Equal("#cHc=", user.GetValue("Password"));

            // The registry changed, so the application builds new settings instead of returning
            // the earlier object.
            IDomainSettings reread = EApplication.GenericInstance.ApplicationSettings;
            Assert.NotSame(settings, reread);
            // The users come back in registry order, and the account is found from its ICAO code
            // given in lower case.
            Assert.Equal(new[] { "FRAanna", "FRAbert" }, reread.GetInstalledUsers(reread.GetAccountFromICAOName("eddf")).Select(u => u.UserNameString));
            Assert.Equal("FRAanna", reread.CurrentUser.UserNameString);

            // The user name lookup ignores case and returns a sequence, here of one user.
            IUser bert = reread.GetInstalledUser("FRABERT").Single();
            var adapter = new MRegistrySettingsAdapter();
            adapter.WriteCurrentUserToRegistry(bert);
            // Writing the user as current stores its id, 2, under CurrentUser.
            Assert.Equal(2, adapter.ReadCurrentUserId());
        }

        // In a gap between two NAV data sets the nearest one is taken when none has to be valid.
        [Fact]
        public void NavDataSetNearestToAGapIsTaken()
        {
            var nav = new ENAVDataSets();
            nav.Add(new ENAVDataSet("N1", new DateTime(2024, 1, 1), new DateTime(2024, 2, 1), new DateTime(2023, 12, 1), "", ""));
            nav.Add(new ENAVDataSet("N2", new DateTime(2024, 3, 1), new DateTime(2024, 4, 1), new DateTime(2024, 2, 1), "", ""));
            // The probe date falls after N1 ends and before N2 starts, nearer N2's start; with
            // false no set has to be valid, so the nearer one, N2, is taken.
            Assert.Equal("N2", nav.GetMostRecentValidNAVDataSet(new DateTime(2024, 2, 20), false).Name);
        }

        // The install info stands below the key that CurrentVersion names; the runway analysis
        // switch is written and read back as a number.
        [Fact]
        public void InstallInfoAndRunwayAnalysisSwitchAreRead()
        {
            // The Legacy key is in HKCU and is removed in Dispose.
            Registry.CurrentUser.CreateSubKey(Vendor + @"\Legacy").SetValue("UseNewRouteGenerator", "True");
            var adapter = new MRegistrySettingsAdapter();
            EDomainSettings settings = adapter.CreateDomainSettings();
            Assert.Equal(40, settings.MaxIcingPercentage);
            Assert.Equal(6.75, settings.JetFuelDensityLbsPerUsGallon);
            Assert.Equal("FlightPlanning", adapter.GetCurrentAppName());
            Assert.Equal("8.1.2", adapter.GetCurrentAppVersionNumber());
            Assert.True(adapter.GetShouldUseNewRouteGenerator());
            // The setup writes no value for runway analysis, yet it reads as enabled.
            Assert.True(adapter.ReadRWAIsEnabled());
            adapter.WriteRWAIsEnabled(false);

            // A new adapter and new settings read the switch again, so the false comes from the
            // registry, not from memory.
            adapter = new MRegistrySettingsAdapter();
            adapter.CreateDomainSettings();
            Assert.False(adapter.ReadRWAIsEnabled());
        }

        // The auto upload choices saved through the settings are the ones read when the settings
        // are built again.
        [Fact]
        public void SavedAutoUploadChoicesAreReadBack()
        {
            EDomainSettings settings = new MRegistrySettingsAdapter().CreateDomainSettings();
            settings.AutoUploadAllowRouteUploadType = RouteUploadTypeSettings.FirstValidRoute;
            settings.AutoUploadUseRouteFromType = UseRouteFromTypeSettings.DynamicIfNoCompany;
            settings.AutoUploadUseAlternateRouteFromType = UseRouteFromTypeSettings.Company;
            settings.AutoUploadFilter = UploadFilter.Exclude;
            // Only this call writes the choices; setting the properties alone is not what the
            // rebuilt settings read.
            settings.SaveAutoUploadSettings();

            EDomainSettings reread = new MRegistrySettingsAdapter().CreateDomainSettings();
            Assert.Equal(RouteUploadTypeSettings.FirstValidRoute, reread.AutoUploadAllowRouteUploadType);
            Assert.Equal(UseRouteFromTypeSettings.DynamicIfNoCompany, reread.AutoUploadUseRouteFromType);
            Assert.Equal(UseRouteFromTypeSettings.Company, reread.AutoUploadUseAlternateRouteFromType);
            Assert.Equal(UploadFilter.Exclude, reread.AutoUploadFilter);
        }

        // The installation must name its version, and the version its border data.
        [Fact]
        public void AnIncompleteInstallationIsRefused()
        {
            // Removes the version's Border data sets while leaving the rest of the installation.
            using (RegistryKey root = Registry.LocalMachine.OpenSubKey(Vendor, true))
                root.DeleteSubKeyTree(@"8.0\Common\Border");
            // The error message names the missing Border data.
            var error = Assert.Throws<SolroTecException>(() => new MRegistrySettingsAdapter().CreateDomainSettings());
            Assert.Contains("Border", error.Message);

            using (RegistryKey root = Registry.LocalMachine.OpenSubKey(Vendor, true))
                root.DeleteValue("CurrentVersion");
            // Without CurrentVersion even uninitialized settings cannot be built, because the
            // install keys hang below that version.
            error = Assert.Throws<SolroTecException>(() => new MRegistrySettingsAdapter().CreateUninitializedDomainSettings());
            Assert.Contains("platform version", error.Message);
        }

        // Account ids: the lowest free one; an account the registry holds badly is refused, or
        // stands blank while the settings are only being set up.
        [Fact]
        public void AccountIdsAndBadAccounts()
        {
            using (RegistryKey root = Registry.LocalMachine.OpenSubKey(Vendor, true))
            {
                // Account 3 has a name but no ICAO_ID.
                root.CreateSubKey(@"Accounts\3").SetValue("Name", "No code");
            }
            var adapter = new MRegistrySettingsAdapter();
            // With accounts 1 and 3 present, the lowest free id is 2.
            Assert.Equal(2, adapter.GetNewAccountId(null));
            Assert.Throws<SolroTecException>(() => adapter.CreateDomainSettings());

            // Uninitialized settings keep the bad account as a blank, invalid entry and still read
            // the current user.
            EDomainSettings settings = new MRegistrySettingsAdapter().CreateUninitializedDomainSettings();
            IAccount blank = settings.GetInstalledAccounts().Single(a => a.AccountId == 3);
            Assert.False(blank.IsValid);
            Assert.Equal("FRAanna", settings.CurrentUser.UserNameString);
        }

        // 060's configuration setup: the configuration system needs an existing shared data path and the web
        // configurations address; an account's configuration borrows an installed user of it.
        [Fact]
        public void ConfigurationSetupNeedsTheSharedPathTheEndpointAndAnInstalledUser()
        {
            StartApplication();
            // The setup writes no web configurations address, so initialization stops with this
            // exact message.
            var error = Assert.Throws<Exception>(() => ConfigurationUtilities.ConfigurationHelper.ConfigInitialize());
            Assert.Equal("The URL for the Web configurations is missing", error.Message);

            // Account 5 has no installed user, and an account's configuration needs one.
            var stranger = new EAccount(5, "LOWW", "Vienna Air", new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(shared, "LOWW")), false);
            error = Assert.Throws<Exception>(() => ConfigurationUtilities.ConfigurationHelper.GetConfiguration(stranger));
            Assert.Equal("Error getting user from account: Vienna Air", error.Message);

            // Removes the shared data path to show ConfigInitialize checks that it exists.
            Directory.Delete(shared, true);
            error = Assert.Throws<Exception>(() => ConfigurationUtilities.ConfigurationHelper.ConfigInitialize());
            Assert.Contains("does not exist", error.Message);
            // Recreated so that Dispose's recursive delete finds the folder.
            Directory.CreateDirectory(shared);
        }

        // The account's CSV files are checked against the column headers (.csc) in the
        // program data's Configuration folder; a missing file needs repair.
        [Fact]
        public void AccountCsvFilesAreCheckedAgainstTheirColumnHeaders()
        {
            StartApplication();
            IDomainSettings settings = EApplication.GenericInstance.ApplicationSettings;
            // The .csc header files come from the program data Configuration folder, while the
            // .csv files come from the account's Configuration folder.
            string configuration = settings.GetProgramDataDir(PPSDataType.Configuration).Path;
            // If the folder already existed, the cleanup removes only the written .csc file and no
            // folders.
            bool existed = Directory.Exists(configuration);
            Directory.CreateDirectory(configuration);
            Directory.CreateDirectory(Path.Combine(shared, "EDDF", "Configuration"));
            File.WriteAllText(Path.Combine(configuration, "crew.csc"), "ID;NAME;RANK;BASE;PHONE");
            // The header line matches crew.csc, so this file passes.
            File.WriteAllText(Path.Combine(shared, "EDDF", "Configuration", "crew.csv"), "ID;NAME;RANK;BASE;PHONE\n1;Anna;CPT;FRA;0691\n");
            try
            {
                var results = settings.ExecuteCSVIntegrityCheck(settings.CurrentUser);
                // The check gives 25 results; the crew file is at index 8 with no errors, while
                // index 0 is stdfuel.csv, which is missing and can be repaired automatically.
                Assert.Equal(25, results.Count);
                Assert.Equal(SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum.NoErrors, results[8].Severity);
                Assert.Equal(SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum.ErrorsAutoRepairable, results[0].Severity);
                Assert.Contains("stdfuel.csv", results[0].Message);
                // A second run gives the same count.
                Assert.Equal(25, settings.ExecuteCSVIntegrityCheck(settings.CurrentUser).Count);
                // A failed check is reported, not passed.
                Assert.StartsWith("STDFUEL: ", settings.ExecuteIntegrityCheck(settings.CurrentUser));
            }
            finally
            {
                File.Delete(Path.Combine(configuration, "crew.csc"));
                // Walks up from the folder, deleting each empty directory the test created, and
                // stops at the first one that still holds anything.
                for (var dir = new DirectoryInfo(configuration); !existed && dir != null && !dir.EnumerateFileSystemInfos().Any(); dir = dir.Parent)
                    dir.Delete();
            }
        }

        // The group download settings are written to and read from the program data's
        // "Group Download" folder; a user's account downloads when "All" or its own entry lists it.
        [Fact]
        public void GroupDownloadSettingsAreSavedReadAndDecideTheDownload()
        {
            StartApplication();
            IDomainSettings settings = EApplication.GenericInstance.ApplicationSettings;
            // The group download file sits in a "Group Download" folder below the program data PPS
            // folder.
            string folder = Path.Combine(settings.GetProgramDataDir(PPSDataType.PPS).Path, "Group Download");
            string file = Path.Combine(folder, "GroupDownloadSettings.xml");
            bool existed = Directory.Exists(folder);
            Directory.CreateDirectory(folder);
            try
            {
                var manager = MGroupDownloadSettingsManager.Instance();
                // Deleted first, so the check starts with no settings file and finds download
                // disabled.
                File.Delete(file);
                Assert.False(manager.IsGroupDownloadEnabled(settings.CurrentUser));
                // The "All" entry lists the account with download off and the entry named after
                // the account lists it with download on; the own entry is enough to enable it.
                manager.SaveGroupDownloadSettings(new EGroupDownloadSettings
                {
                    TimerIntervalMinutes = 15,
                    BaseURL = "http://127.0.0.1:8080/groups",
                    Users = new System.Collections.Generic.List<EGroupDownloadUserSettings>
                    {
                        new EGroupDownloadUserSettings { Name = "All", Accounts = new System.Collections.Generic.List<EGroupDownloadAccountSettings>
                            { new EGroupDownloadAccountSettings { Name = "EDDF", PerformDownload = false } } },
                        new EGroupDownloadUserSettings { Name = "Frankfurt Air", Accounts = new System.Collections.Generic.List<EGroupDownloadAccountSettings>
                            { new EGroupDownloadAccountSettings { Name = "EDDF", PerformDownload = true } } },
                    }
                });

                EGroupDownloadSettings read = manager.LoadGroupDownloadSettings();
                Assert.Equal(15, read.TimerIntervalMinutes);
                Assert.Equal("http://127.0.0.1:8080/groups", read.BaseURL);
                Assert.Equal(new[] { "All", "Frankfurt Air" }, read.Users.Select(u => u.Name));
                Assert.True(manager.IsGroupDownloadEnabled(settings.CurrentUser));

                // Turns off the account's own entry; with "All" already off, download is disabled.
                read.Users[1].Accounts[0].PerformDownload = false;
                manager.SaveGroupDownloadSettings(read);
                Assert.False(manager.IsGroupDownloadEnabled(settings.CurrentUser));
            }
            finally
            {
                File.Delete(file);
                // Removes only empty folders the test created, as in the CSV test.
                for (var dir = new DirectoryInfo(folder); !existed && dir != null && !dir.EnumerateFileSystemInfos().Any(); dir = dir.Parent)
                    dir.Delete();
            }
        }
    }
}
