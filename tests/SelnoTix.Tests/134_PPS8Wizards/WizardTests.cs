using System.IO;
using System.Linq;
using PPS8Wizards;
using PPS8Wizards.ViewModel.WizardPages;
using PPS8Wizards.ViewModel.XmlConfiguration;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.PPS8Wizards
{
    [Collection(Installation.Collection)]
    public class WizardTests
    {
        // The user wizard that the shell starts is built from its XML file; its user page lists
        // the accounts registered on this machine.
        [Fact]
        public void WizardIsBuiltFromItsXml()
        {
            using (new Installation())
            {
                UserAccountContext.Instance.ResetUserAccountContext();
                string config = Path.Combine(StandIn.RepoRoot, "134_PPS8Wizards", "src", "UserWizardConfig.xml");
                var pages = new XmlWizardFactory(config).GeneratePages(out string title).ToList();

                Assert.Equal("PPS8 User Wizard", title);
                Assert.Equal(new[] { typeof(WelcomePageViewModel), typeof(CreateUserPageViewModel), typeof(ConfirmationPageViewModel), typeof(ExitPageViewModel) },
                    pages.Select(p => p.GetType()));
                Assert.Equal("Crew Briefing Users", pages[1].Header);
                Assert.Equal(new[] { "EDDF" }, ((CreateUserPageViewModel)pages[1]).PPSAccounts.Select(a => a.ICAO_ID));
            }
        }

        // The crew briefing user is tested online; one that the service refuses is not queued for
        // registration. (A valid one is committed to the registry by CommitChanges, whose error path shows
        // a WPF message box, so it does not run here.)
        [Fact]
        public void RefusedUserIsNotRegistered()
        {
            using (new Installation())
            {
                WebServiceFactoryFacade.RegisterControlPanelService(StandIn.Url("ControlPanelService"));
                UserAccountContext.Instance.ResetUserAccountContext();
                var page = new CreateUserAccountPageViewModel("User", "User", "") { ValidateMessage = "valid", ValidateErrorMessage = "refused" };

                page.Username = "dispatch1";
                page.Password = "wrong";
                page.ValidateCommand.Execute(null);

                Assert.Equal("refused", page.StatusMessage);
                Assert.Empty(UserAccountContext.Instance.UsersToBeRegistered);
                Assert.False(page.AllowNext);
            }
        }
    }
}
