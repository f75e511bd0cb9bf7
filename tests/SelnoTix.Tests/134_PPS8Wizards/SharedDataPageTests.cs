using System.IO;
using System.Linq;
using PPS8Wizards;
using PPS8Wizards.ViewModel.WizardPages;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.PPS8Wizards
{
    [Collection(Installation.Collection)]
    public class SharedDataPageTests
    {
        // The page starts at the installation's shared data folder; a missing folder holds the wizard back;
        // a chosen folder becomes the wizard's folder and lists the accounts found in it, those not yet registered
        // on this machine marked so.
        [Fact]
        public void ChosenFolderListsItsAccounts()
        {
            using (var installation = new Installation())
            {
                UserAccountContext.Instance.ResetUserAccountContext();
                string corporate = Directory.CreateDirectory(Path.Combine(installation.SharedPath, "Corporate")).FullName;
                Directory.CreateDirectory(Path.Combine(corporate, "SKY"));
                File.WriteAllText(Path.Combine(corporate, "SKY", "AccountInfo.xml"),
                    "<PPSAccount Id=\"SKY\"><Name>Skyways</Name><EnableAlternateFilingAccount>false</EnableAlternateFilingAccount>" +
                    "<ActiveAutoUploadAccount>false</ActiveAutoUploadAccount></PPSAccount>");

                var page = new ConfigureSharedDataPathViewModel("Corporate data", "Shared data", "");
                Assert.Equal(installation.SharedPath, page.SharedDataPath);
                Assert.True(page.AllowNext);
                Assert.True(page.IsNoAccountsFound);

                page.SharedDataPath = Path.Combine(corporate, "missing");
                Assert.False(page.AllowNext);
                Assert.Null(page.Accounts);

                page.SharedDataPath = corporate;
                Assert.True(page.HasAccounts);
                var account = page.Accounts.Single();
                Assert.Equal("Skyways", account.Name);
                Assert.True(account.IsUnregistered);
                Assert.Equal(corporate, UserAccountContext.Instance.SharedDataFolder);
            }
        }
    }
}
