/*
 * Tests that the corporate and user view models of the settings manager save their values. The
 * corporate data folder goes to the machine's InstallRoot registry key, and the banner timeout is
 * saved for the user. InstallRoot reads a saved value back from that key.
 */
using System.IO;
using Microsoft.Win32;
using PPS8SettingsManager.ViewModels;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.PPS8SettingsManager
{
    [Collection(Installation.Collection)]
    public class SettingsManagerTests
    {
        // The corporate data folder is saved to the machine's install root only when it is an
        // existing folder; the banner timeout (0 stands for 10 seconds) is saved for the user.
        [Fact]
        public void CorporateDataFolderAndBannerTimeoutAreSaved()
        {
            using (var installation = new Installation())
            {
                string folder = Path.Combine(installation.SharedPath, "Corporate");
                var corporate = new CorporateDataViewModel();
                corporate.SharedDataPath = Path.Combine(folder, "missing");
                corporate.SaveCommand.Execute(null);
                // The missing folder is refused, so the value the installation set up stays.
                Assert.Equal(installation.SharedPath, InstallRoot("SharedDataPath"));

                Directory.CreateDirectory(folder);
                corporate.SharedDataPath = folder;
                corporate.SaveCommand.Execute(null);
                Assert.Equal(folder, InstallRoot("SharedDataPath"));
                // After a save, Save stays off until the next change.
                Assert.False(corporate.SaveCommand.CanExecute(null));

                var user = new UserSettingsViewModel { InfoWarningBannerAutoTimeoutSeconds = 0 };
                user.SaveCommand.Execute(null);
                Assert.Equal(10, user.InfoWarningBannerAutoTimeoutSeconds);
            }
        }

        private static object InstallRoot(string name)
        {
            // OpenSubKey returns null when the key is absent, so this helper relies on the
            // installation having created InstallRoot.
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SELNOTIX\8.0\InstallRoot"))
                return key.GetValue(name);
        }
    }
}
