/*
 * Tests the settings migration tool against a registry holding two accounts, their users, the
 * machine's auto-upload values and a legacy ppsprt.pps for EKCH. The constructor writes that state
 * and clears the import record files; Dispose disposes the installation. Each test starts
 * MigrationProgram in a new AppDomain whose config points the web service endpoints at
 * StandIn.Port. Prepare sets the migration state and lists accounts, and the migrate methods run
 * the printer or scheduled flight planning handlers. Results come back as strings across the
 * domain boundary.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using Microsoft.Win32;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.ExtensionMethods;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.LegacyDataReader.PrinterSettings;
using PPS8SettingsMigrationTool.LegacyDataReader.ScheduledFlightPlanningSettings;
using PPS8SettingsMigrationTool.MigrationHandler.PrinterSettings;
using PPS8SettingsMigrationTool.MigrationHandler.ScheduledFlightPlanningSettings;
using PPS8SettingsMigrationTool.Validator.PrinterSettings;
using PPS8SettingsMigrationTool.Validator.ScheduledFlightPlanningSettings;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Unity;
using Xunit;

namespace SelnoTix.Tests.PPS8SettingsMigration
{
    /// <summary>
    /// Two accounts as the registry holds them: EDDF (user pilot1, whose printer settings the
    /// stand-in's configuration API already has) and EKCH (user dispatch1, password stored "#"+Base64,
    /// with its ppsprt.pps and the machine's auto-upload settings still local).
    /// </summary>
    [Collection(Installation.Collection)]
    public class SettingsMigrationTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance of the class for each test, so each test gets its own
        /// Installation.
        /// </summary>
        private readonly Installation installation = new Installation();

        public SettingsMigrationTests()
        {
            string cargo = Path.Combine(installation.SharedPath, "EKCH");
            Directory.CreateDirectory(Path.Combine(cargo, "PPS"));
            // Judging by the asserts below, the lines are portrait, landscape and price offer.
            // Within a line the values are PageWidthChar, PageLengthLines, FontSize and
            // MarginLeft: 80 and 2 come from line one, 8 from line two and 60 from line three.
            File.WriteAllText(Path.Combine(cargo, "PPS", "ppsprt.pps"), "80,66,10,2\r\n132,50,8,4\r\n96,60,9,6\r\n");
            using (RegistryKey accounts = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\Accounts"))
            {
                using (RegistryKey eddf = accounts.CreateSubKey("1"))
                    eddf.SetValue("Path", installation.AccountPath);
                using (RegistryKey ekch = accounts.CreateSubKey("2"))
                {
                    ekch.SetValue("Name", "Nordic Cargo");
                    ekch.SetValue("ICAO_ID", "EKCH");
                    ekch.SetValue("Path", cargo);
                    ekch.SetValue("ActiveAutoUploadAccount", "1");
                }
            }
            using (RegistryKey upload = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\AutoUpload"))
            {
                // These values come back from MigrateScheduledFlightPlanning as 6,12, True, 90 and
                // 500; the DWord 1 reads as True.
                upload.SetValue("UploadHours", "6,12");
                upload.SetValue("AllowUnderfuel", 1, RegistryValueKind.DWord);
                upload.SetValue("LatestUpdateMinutes", 90, RegistryValueKind.DWord);
                upload.SetValue("CargoDifference", 500, RegistryValueKind.DWord);
            }
            // User 2 belongs to account 2, EKCH, and its password is stored as '#' plus Base64, a
            // form UserAccountHelper.DecodePassword accepts.
            AddUser(2, "dispatch1", "#" + Convert.ToBase64String(Encoding.UTF8.GetBytes("secret3")), 2);
            // Clears the two import record files so each test sees only its own imports, which the
            // empty check in MigrationFailuresAreReported depends on.
            foreach (string kept in new[] { "printerimport", "scheduledflightplanningimport" })
                File.Delete(Path.Combine(StandIn.Folder, "data", "records", kept + ".txt"));
        }

        /// <summary>
        /// CurrentAccount holds the account's key name under Accounts as a string, tying the user
        /// to that account.
        /// </summary>
        private static void AddUser(int id, string name, string password, int account)
        {
            using (RegistryKey user = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SELNOTIX\Users\" + id))
            {
                user.SetValue("UserName", name);
                user.SetValue("Password", password);
                user.SetValue("CurrentAccount", account.ToString());
            }
        }

        public void Dispose()
        {
            installation.Dispose();
        }

        /// <summary>
        /// The wizard's program (141) in a domain of its own, with its app.config pointing the
        /// endpoints at this run's stand-in; it starts the application and registers the printer
        /// migration types as its start does.
        /// </summary>
        public class MigrationProgram : MarshalByRefObject
        {
            public MigrationProgram()
            {
                Assert.NotNull(typeof(SelnoTix.Domain.Configurations.EDomainSettings).Assembly);
                // Runs inside the new domain, so the application, the web service factory and the
                // Unity registrations belong to that domain and not to the test's.
                EApplication.StartApplication(MManagerFactory.Instance);
                WebServiceFactoryFacade.RegisterTokenService();
                // These registrations let MigratePrinter resolve IPrinterSettingsMigrationHandler
                // with a reader and validator injected through its constructor.
                PPS8SettingsMigrationManager.UnityContainer.RegisterType<ILegacyPrinterSettingsDataReader, LegacyPrinterSettingsDataReader>();
                PPS8SettingsMigrationManager.UnityContainer.RegisterType<IPrinterSettingsMigrationValidator, PrinterSettingsMigrationValidator>();
                PPS8SettingsMigrationManager.UnityContainer.RegisterType<IPrinterSettingsMigrationHandler, PrinterSettingsMigrationHandler>();
            }

            private static PPS8SettingsMigrationManager Manager => PPS8SettingsMigrationManager.Instance;

            /// <summary>
            /// Single throws unless exactly one account has this ICAO code.
            /// </summary>
            private static AccountToMigrate Account(string icao) => Manager.GetPossibleAccountsToMigrate().Single(a => a.IcaoIdentifier == icao);

            /// <summary>
            /// Gives name-ICAO, then the user names, then each setting as Setting=HasBeenMigrated;
            /// a null Settings list counts as empty.
            /// </summary>
            private static string Describe(AccountToMigrate a) =>
                a.NameAndIcaoIdentifier() + " " + string.Join(",", a.RegisteredUsers.Select(u => u.UserNameString)) + " " +
                string.Join(",", (a.Settings ?? new SettingToMigrate[0]).Select(s => s.Setting + "=" + s.HasBeenMigrated));

            public string[] Prepare()
            {
                // Setting each account's state comes first, so Describe and GetAccountsToMigrate
                // reflect which settings are migrated.
                Manager.SetSettingsMigrationStateForAllAccounts();
                // Account lines are sorted so the expected array does not depend on registry
                // order; the pending line and the machine line come last.
                return Manager.GetPossibleAccountsToMigrate().Select(Describe).OrderBy(d => d)
                    .Concat(new[] { "pending " + string.Join(",", Manager.GetAccountsToMigrate().Select(a => a.IcaoIdentifier)) })
                    .Concat(new[] { "this machine " + Manager.ShouldAccountsBeMigratedOnThisMachine() }).ToArray();
            }

            public string[] MigratePending()
            {
                // Each result pairs an account with one outcome per setting, written as IsSuccess
                // followed directly by Error.
                var results = Manager.MigrateSettingsForAccounts(Manager.GetAccountsToMigrate());
                var again = new PrinterSettingsMigrationValidator().Validate(Account("EKCH"));
                return results.Select(r => r.Key.IcaoIdentifier + " " + string.Join(",", r.Value.Select(v => v.IsSuccess + v.Error)))
                    .Concat(new[] { "migrated now " + again.HasSettingBeenMigrated }).ToArray();
            }

            public string MigratePrinter(string icao, string userName)
            {
                AccountToMigrate account = Account(icao);
                // Renaming the first user changes whose credentials the handler uses; the tests
                // pass an unknown name and an empty one to make the import or the token request
                // fail.
                if (userName != null)
                    ((EUser)account.RegisteredUsers.First()).UserName = new EUserName(userName);
                var result = PPS8SettingsMigrationManager.UnityContainer.Resolve<IPrinterSettingsMigrationHandler>().Migrate(account);
                return result.IsSuccess + " " + result.Error;
            }

            public string MigrateScheduledFlightPlanning()
            {
                // Built by hand, since only the printer types are registered in Unity.
                var handler = new ScheduledFlightPlanningSettingsMigrationHandler(new LegacyScheduledFlightPlanningSettingsDataReader(), new ScheduledFlightPlanningSettingsMigrationValidator());
                var account = Account("EKCH");
                var contract = (ScheduledFlightPlanningSettingsContract)handler.LegacyDataReader.ReadData(account.RegisteredUsers.First());
                // The parts are evaluated left to right, so Validate runs before Migrate.
                return handler.Validate(account).HasSettingBeenMigrated + " " + contract.UploadHours + " " + contract.AllowUnderfuel + " " +
                    contract.LatestUpdateMinutes + " " + contract.CargoDifference + " " + handler.Migrate(account).IsSuccess;
            }
        }

        private static MigrationProgram StartProgram()
        {
            string config = Path.Combine(Path.GetTempPath(), "migration-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(config + ".appSettings", File.ReadAllText(Path.Combine(StandIn.RepoRoot, "stubs", "ASWebServicesStandIn", "appSettings.config")).Replace("127.0.0.1:8740/", "127.0.0.1:" + StandIn.Port + "/"));
            File.WriteAllText(config, "<configuration><appSettings file=\"" + config + ".appSettings\" /></configuration>");
            // The domain is left to the process's end: unloading it can crash Mono's runtime later.
            var program = AppDomain.CreateDomain("PPS8SettingsMigrationTool", null,
                new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(SettingsMigrationTests).Assembly.Location), ConfigurationFile = config });
            // The returned object is a proxy that forwards each call into the new domain, which
            // MarshalByRefObject allows.
            return (MigrationProgram)program.CreateInstanceAndUnwrap(typeof(MigrationProgram).Assembly.FullName, typeof(MigrationProgram).FullName);
        }

        // The registry's accounts with their users; the configuration API already holds
        // EDDF's printer settings, so only EKCH is pending; with no master user this machine migrates.
        [Fact]
        public void PreparationFindsPendingAccounts()
        {
            Assert.Equal(new[] { "Frankfurt Air-EDDF pilot1 PrinterSettings=True", "Nordic Cargo-EKCH dispatch1 PrinterSettings=False", "pending EKCH", "this machine True" },
                StartProgram().Prepare());
        }

        // A master user on any account leaves the migration to the master's machine.
        [Fact]
        public void MasterUserStopsMigrationOnThisMachine()
        {
            // Adding this user to account 2 is enough to turn the machine's answer to False.
            AddUser(3, "EKCHMasterUser", "x", 2);
            Assert.Equal("this machine False", StartProgram().Prepare().Last());
        }

        // EKCH's ppsprt.pps goes to the import of the configuration API with the token
        // of its first user; validated again, it is migrated.
        [Fact]
        public void MigrationWritesLegacyPrinterSettings()
        {
            var program = StartProgram();
            // Prepare runs first so that GetAccountsToMigrate returns EKCH.
            program.Prepare();
            Assert.Equal(new[] { "EKCH True", "migrated now True" }, program.MigratePending());
            string[] kept = StandIn.Records("printerimport");
            // Each record line is client;key;value, with EKCH's data imported under PPS-CARGO.
            Assert.Contains("PPS-CARGO;PortraitPrinter.PageWidthChar;80", kept);
            Assert.Contains("PPS-CARGO;PortraitPrinter.MarginLeft;2", kept);
            Assert.Contains("PPS-CARGO;LandscapePrinter.FontSize;8", kept);
            Assert.Contains("PPS-CARGO;PriceOfferPrinter.PageLengthLines;60", kept);
        }

        // A missing ppsprt.pps, a user the configuration API refuses and a user the token
        // service gives no token each fail the account's migration with their reason.
        [Fact]
        public void MigrationFailuresAreReported()
        {
            var program = StartProgram();
            // EDDF's account path has no ppsprt.pps, so reading the legacy data fails.
            Assert.StartsWith("False System.Exception: Settings file not found", program.MigratePrinter("EDDF", null));
            Assert.Equal("False PrinterSettings are not migrated. Result from Web API settings: missing result", program.MigratePrinter("EKCH", "stranger"));
            Assert.Contains("AuthenticationException", program.MigratePrinter("EKCH", ""));
            Assert.Empty(StandIn.Records("printerimport"));
        }

        // The machine's auto-upload settings become the scheduled flight planning contract and
        // are imported for the account (the stand-in already holds PPS-CARGO's, so it counts as migrated).
        [Fact]
        public void ScheduledFlightPlanningSettingsAreReadAndImported()
        {
            // The fields, in order, are the Validate answer, upload hours, allow underfuel, latest
            // update minutes, cargo difference and the migration's success.
            Assert.Equal("True 6,12 True 90 500 True", StartProgram().MigrateScheduledFlightPlanning());
            Assert.Contains("PPS-CARGO;UploadHours;6,12", StandIn.Records("scheduledflightplanningimport"));
        }

        // An account is checked for name, ICAO code and users before its validator runs; the
        // helpers decode stored passwords and take the first user.
        [Fact]
        public void AccountChecksAndHelpers()
        {
            var account = new EAccount(2, "EKCH", "Nordic Cargo", null, false);
            var empty = new AccountToMigrate(account, new IUser[0]);
            // The handler gets no validator, so an account that passes the structural checks ends
            // with "Validator is missing".
            var handler = new PrinterSettingsMigrationHandler(new LegacyPrinterSettingsDataReader(), null);
            // Each structural check gives its own message before any validator is needed.
            Assert.EndsWith("AccountToMigrate has no users.", handler.Validate(empty).Error);
            Assert.EndsWith("AccountToMigrate is missing.", handler.Validate(null).Error);
            Assert.EndsWith("Account is not set for AccountToMigrate.", handler.Validate(new AccountToMigrate(null, new IUser[0])).Error);
            var withUser = new AccountToMigrate(account, new IUser[] { new EUser(2, new EUserName("dispatch1"), "#c2VjcmV0Mw==", account) });
            Assert.Equal("Could not validate migration of setting: PrinterSettings for this account: Nordic Cargo-EKCH. Reason: Validator is missing.", handler.Validate(withUser).Error);

            Assert.Equal("secret3", UserAccountHelper.DecodePassword("#c2VjcmV0Mw=="));
            // A password without the leading '#' is returned unchanged.
            Assert.Equal("secret3", UserAccountHelper.DecodePassword("secret3"));
            // Taking the first user of an account with none throws ArgumentException.
            Assert.Throws<ArgumentException>(() => UserAccountHelper.GetUserFromAccount(empty));
            Assert.Equal("secret3", UserAccountHelper.ConvertUser(UserAccountHelper.GetUserFromAccount(withUser)).Password);
            // With no name set, NameAndIcaoIdentifier gives the ICAO code alone, and the
            // constructor accepts a null user list.
            Assert.Equal("EKCH", new AccountToMigrate(new EAccount { ICAO_ID = "EKCH" }, null).NameAndIcaoIdentifier());
        }
    }
}
