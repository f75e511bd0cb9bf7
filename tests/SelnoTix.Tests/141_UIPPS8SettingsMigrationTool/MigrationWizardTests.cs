/*
 * Drives the migration wizard's view models without a window. One test builds the pages from the
 * WizardConfiguration.xml in the program's source folder. The other fills
 * SettingsMigrationController.AccountsToMigrate with view items, then checks selection, warnings
 * and which accounts the confirmation page lists after Activate. That collection is assigned
 * before the confirmation page is activated.
 */
using System.IO;
using System.Linq;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.Validator;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Tests.ASWebServices;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;
using UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration;
using Xunit;

namespace SelnoTix.Tests.UIPPS8SettingsMigrationTool
{
    public class MigrationWizardTests
    {
        // The wizard XML that ships with the program gives its title and its pages in order; texts
        // the XML leaves out come from the program's default strings.
        [Fact]
        public void WizardIsBuiltFromItsXml()
        {
            // RepoRoot walks up from the test assembly to the folder holding SelnoTix.sln, so the
            // test reads the XML in the source tree and not a copy.
            string config = Path.Combine(StandIn.RepoRoot, "141_UIPPS8SettingsMigrationTool", "src", "WizardConfiguration.xml");
            var pages = new XmlWizardFactory(config).GeneratePages(out string title).ToList();

            Assert.Equal("PPS8 Settings Migration Tool", title);
            // Page types are compared by name and in order; the pages[0] and pages[2] checks below
            // rely on this order.
            Assert.Equal(new[] { "PreparationPageViewModel", "WelcomePageViewModel", "SelectAccountsToMigratePageViewModel", "ConfirmationPageViewModel", "ExitPageViewModel" },
                pages.Select(p => p.GetType().Name));
            Assert.Equal("Preparation", pages[0].Header);
            Assert.Equal("Accounts", pages[2].StepName);
        }

        /// <summary>
        /// Builds an account under a fixed EKCH account with a single user named userName, and with
        /// the given settings as its list.
        /// </summary>
        private static AccountToMigrate Account(string userName, params SettingToMigrate[] settings)
        {
            var account = new EAccount { ICAO_ID = "EKCH", Name = "Nordic Cargo" };
            return new AccountToMigrate(account, new[] { new EUser(account) { UserName = new EUserName(userName) } }) { Settings = settings };
        }

        // An account lists the settings still to migrate and can be chosen; the confirmation page
        // shows the chosen ones. An account that failed validation, or has a master user, is not ready.
        [Fact]
        public void AccountsAreChosenForMigration()
        {
            // One setting is still pending and one is flagged as migrated; only the pending one
            // may appear in the warning text checked below.
            var account = Account("dispatch1",
                new SettingToMigrate { Setting = Settings.PrinterSettings },
                new SettingToMigrate { Setting = Settings.ScheduledFlightPlanningSettings, HasBeenMigrated = true });
            var pending = new AccountToMigrateViewItem(account, account.Settings);
            var failed = Account("pilot1");
            // A failed validation result makes its Error the item's warning and keeps the item
            // from being selected.
            failed.ValidationResult = new AccountMigrationValidationResult { IsSuccess = false, Error = "no users" };
            var failedItem = new AccountToMigrateViewItem(failed, new SettingToMigrate[0]);
            // Both items go into the static collection that the confirmation page takes its
            // accounts from on Activate.
            SettingsMigrationController.AccountsToMigrate = new System.Collections.ObjectModel.ObservableCollection<AccountToMigrateViewItem> { pending, failedItem };

            pending.IsSelected = true;
            // Selecting the failed item is tried on purpose: the assertion below expects the
            // setter to leave it unselected.
            failedItem.IsSelected = true;

            Assert.Equal("PrinterSettings for this account have not been migrated yet", pending.Warnings);
            Assert.True(pending.IsAccountReadyForMigration);
            Assert.False(failedItem.IsSelected);
            Assert.Equal("no users", failedItem.Warnings);
            // The EKCHMasterUser user name alone keeps this account from being ready, with no
            // settings and no validation result set.
            Assert.False(new AccountToMigrateViewItem(Account("EKCHMasterUser"), new SettingToMigrate[0]).IsAccountReadyForMigration);

            var confirmation = new ConfirmationPageViewModel("Confirm", "Confirm", "");
            confirmation.Activate();
            // Only the selected, ready item is listed, and with one account chosen AllowNext is
            // true.
            Assert.Equal(new[] { pending }, confirmation.AccountsToMigrate);
            Assert.True(confirmation.AllowNext);
        }
    }
}
