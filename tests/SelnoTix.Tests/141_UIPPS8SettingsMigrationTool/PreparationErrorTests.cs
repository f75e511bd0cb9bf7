using PPS8SettingsMigrationTool;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;
using Xunit;

namespace SelnoTix.Tests.UIPPS8SettingsMigrationTool
{
    public class PreparationErrorTests
    {
        // An error of the preparation is shown on the preparation and welcome pages, and the welcome page
        // then lets the user go no further; without one the welcome page goes on.
        [Fact]
        public void PreparationErrorHoldsTheWizard()
        {
            try
            {
                var welcome = new WelcomePageViewModel("Welcome", "Welcome", "");
                welcome.Activate();
                Assert.True(welcome.ShowNext);

                PPS8SettingsMigrationManager.ErrorMessage = "An error occurred setting the migration state for all accounts";
                PPS8SettingsMigrationManager.ErrorString = "token refused";
                var preparation = new PreparationPageViewModel("Preparing", "Preparing", "");
                preparation.Activate();
                welcome.Activate();

                Assert.Equal(PPS8SettingsMigrationManager.ErrorMessage, preparation.ErrorMessage);
                Assert.Equal("token refused", welcome.ErrorString);
                Assert.False(welcome.ShowNext);
            }
            finally
            {
                PPS8SettingsMigrationManager.ErrorMessage = null;
                PPS8SettingsMigrationManager.ErrorString = null;
            }
        }
    }
}
