/*
 * Tests the view models for currency, group download, scheduled upload, live-update proxy and SQL
 * Server settings, each inside a new Installation. Each test changes a value, runs Save and checks
 * what was stored. It reads the stored value either directly or through a new view model built
 * after Restart. Save's CanExecute turning false afterwards shows that no change is left pending.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ASConfiguration;
using PPS8SettingsManager.ViewModels;
using SelnoTix.Business.Configuration;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.Configurations.Mediator.Settings;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.PPS8SettingsManager
{
    [Collection(Installation.Collection)]
    public class SettingsPageTests
    {
        // The settings manager started anew reads what was saved.
        private static void Restart()
        {
            Installation.FreshSettingsReader();
            EApplication.StartApplication(new MManagerFactory());
            EApplication.StartApplication(MManagerFactory.Instance);
        }

        // The account's euro rate takes '.' and ',' alike; a changed rate enables Save and is saved to the
        // account's corporate settings.
        [Fact]
        public void EuroRateIsSavedForTheAccount()
        {
            using (var installation = new Installation())
            {
                // The token service and configuration API use local StandIn URLs, and Config gets
                // the shared path plus a cache folder under it. CorporateSettings.xml is written
                // under the account's Configuration folder, which is created first.
                WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
                Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                    Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration"));
                try
                {
                    var currency = new CurrencyViewModel { Account = installation.Account };
                    Assert.False(currency.SaveCommand.CanExecute(null));
                    // A comma decimal also counts as a change; the file saved later holds 1.25
                    // with a dot.
                    currency.EuroRate = "1,25";
                    Assert.True(currency.SaveCommand.CanExecute(null));
                    currency.EuroRate = "1.25";
                    currency.SaveCommand.Execute(null);
                    Assert.False(currency.IsChanged);
                    string saved = File.ReadAllText(Path.Combine(installation.AccountPath, "Configuration", "CorporateSettings.xml"));
                    Assert.Contains("Currencies", saved);
                    Assert.Contains("1.25", saved);
                }
                finally
                {
                    // In finally so it runs even when an assert fails: Config is reset to a user
                    // on account EDDF instead of the configuration set up above.
                    Config.ResetUserConfiguration(new User(installation.User.UserNameString, installation.User.Password, new Account("EDDF")));
                }
            }
        }

        // A "NONE" placeholder beside a real account is dropped and the account stays enabled; an interval of 0
        // is saved as the default of 10 minutes; other users' profiles stay.
        [Fact]
        public void GroupDownloadKeepsStoredAccountsAndSavesTheDefaultInterval()
        {
            using (new Installation())
            {
                var manager = MGroupDownloadSettingsManager.Instance();
                // The file the manager saves to and loads from; its folder is created before the
                // first save, and the file is deleted in finally.
                string file = Path.Combine(EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(PPSDataType.PPS).Path, "Group Download", "GroupDownloadSettings.xml");
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                try
                {
                    manager.SaveGroupDownloadSettings(new EGroupDownloadSettings { TimerIntervalMinutes = 15, Users = new List<EGroupDownloadUserSettings> {
                        new EGroupDownloadUserSettings { Name = "All", Accounts = new List<EGroupDownloadAccountSettings> {
                            new EGroupDownloadAccountSettings { Name = "None" }, new EGroupDownloadAccountSettings { Name = "EDDF", PerformDownload = true } } },
                        new EGroupDownloadUserSettings { Name = "other", Accounts = new List<EGroupDownloadAccountSettings>() } } });
                    var groupDownload = new GroupDownloadViewModel();
                    // Only EDDF is listed; the None entry is not treated as an enabled account.
                    Assert.Equal("EDDF", groupDownload.GroupDownloadEnabledAccounts.Single().ICAO_ID);

                    groupDownload.GroupDownloadInterval = 0;
                    groupDownload.SaveCommand.Execute(null);
                    EGroupDownloadSettings saved = manager.LoadGroupDownloadSettings();
                    // The 0 set above is saved as 10, not as 0 or the stored 15.
                    Assert.Equal(10, saved.TimerIntervalMinutes);
                    // The None entry is also gone from the saved file, leaving EDDF as the only
                    // account of All.
                    Assert.Equal("EDDF", saved.Users.Single(u => u.Name == "All").Accounts.Single().Name);
                    // Another Windows user's profile is kept.
                    Assert.Contains(saved.Users, u => u.Name == "other");
                }
                finally
                {
                    File.Delete(file);
                }
            }
        }

        // The account chosen for scheduled flight planning is saved as active; its settings are not migrated
        // while the machine names no auto-dispatch user for it.
        [Fact]
        public void ActiveAutoUploadAccountIsSavedAndWaitsForItsDispatchUser()
        {
            using (new Installation())
            {
                var scheduled = new global::PPS8UserManager.ViewModels.ScheduledViewModel();
                // A new installation has no account enabled for auto-upload.
                Assert.Empty(scheduled.ActiveAutoUploadAccounts);
                var account = scheduled.Accounts.Single();
                scheduled.DefaultAutoUploadAccount = account;
                scheduled.EnableAccountForAutoUploadCommand.Execute(null);
                Assert.Same(account, scheduled.ActiveAutoUploadAccounts.Single());
                // Enabling an account also puts it among the accounts awaiting migration.
                Assert.Same(account, scheduled.ToMigrateAutoUploadAccounts.Single());

                scheduled.MigrateSettingsCommand.Execute(null);
                // With no auto-dispatch user named on the machine, migrating leaves the account
                // pending and migrates nothing.
                Assert.Same(account, scheduled.ToMigrateAutoUploadAccounts.Single());
                Assert.Empty(scheduled.MigratedAutoUploadAccounts);

                scheduled.SaveCommand.Execute(null);
                Assert.False(scheduled.SaveCommand.CanExecute(null));
                // A new view model reads the saved active account back.
                Assert.Equal("EDDF", new global::PPS8UserManager.ViewModels.ScheduledViewModel().ActiveAutoUploadAccounts.Single().ICAO_ID);
            }
        }

        // The live-update proxy is saved to the machine's settings, the password kept encoded, and read back
        // as it was typed; Save is off again until the next change.
        [Fact]
        public void ProxySettingsAreSavedAndReadBack()
        {
            using (new Installation())
            {
                // the installation's configuration key, below which the live-update settings stand
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\Configuration").Dispose();
                Restart();
                // The password is typed in plain form; after the round trip it is compared with
                // its stored form.
                var proxy = new LiveUpdateProxyViewModel { ShouldUseProxy = true, ProxyAddress = "proxy.local", ProxyPort = "3128", ProxyUser = "ops", ProxyPassword = "s3cret" };
                Assert.True(proxy.SaveChangesCommand.CanExecute(null));
                proxy.SaveChangesCommand.Execute(null);
                Assert.False(proxy.SaveChangesCommand.CanExecute(null));

                // The values are read only after Restart, so they must have reached storage.
                Restart();
                var read = new LiveUpdateProxyViewModel();
                Assert.True(read.ShouldUseProxy);
                Assert.Equal("proxy.local", read.ProxyAddress);
                Assert.Equal("3128", read.ProxyPort);
                Assert.Equal("s3cret", read.ProxyPassword);
                // The stored form differs from the typed password, while the view model shows it
                // as typed.
                Assert.NotEqual("s3cret", EApplication.GenericInstance.ApplicationSettings.LiveUpdateProxySettings.ProxyEncodedPassword);
            }
        }

        // The SQL Server role and server are saved to the installation and read back.
        [Fact]
        public void SqlServerSettingsAreSavedAndReadBack()
        {
            using (new Installation())
            {
                var sql = new SqlSettingsViewModel();
                // A new installation's server name is localhost.
                Assert.Equal("localhost", sql.SqlServername);
                sql.SelectedSqlRole = SQLRoleType.Client;
                sql.SqlServername = "sql1";
                sql.SaveChangesCommand.Execute(null);
                Assert.False(sql.SaveChangesCommand.CanExecute(null));

                Restart();
                var read = new SqlSettingsViewModel();
                Assert.Equal(SQLRoleType.Client, read.SelectedSqlRole);
                Assert.Equal("sql1", read.SqlServername);
                // A view model freshly read from storage has no change to save.
                Assert.False(read.SaveChangesCommand.CanExecute(null));
            }
        }
    }
}
