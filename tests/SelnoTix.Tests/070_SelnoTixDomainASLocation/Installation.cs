using System;
using System.IO;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using Microsoft.Win32;
using SelnoTix.Domain.ManagerFactory;
using Xunit;

namespace SelnoTix.Tests.DomainASLocation
{
    /// <summary>
    /// An installation as the installer and the wizards leave it: HKLM\SOFTWARE\SELNOTIX with one
    /// account (EDDF, shared data in a temporary folder) and two NAV2 data sets, HKCU with its user;
    /// the application is started anew on it. Removed again on Dispose. Test classes that use it
    /// join the collection of the other registry tests.
    /// </summary>
    public sealed class Installation : IDisposable
    {
        /// <summary>
        /// The collection runs alone, after the others: FastRouting's window (137) would otherwise be shown while other
        /// collections show Windows Forms windows on threads of their own, which Mono's Windows Forms does not bear.
        /// </summary>
        [CollectionDefinition(Collection, DisableParallelization = true)]
        public sealed class Alone { }

        public const string Collection = "Test collection for SelnoTix.Tests.ConfigurationsFoundation.RegistrySettingsTests";
        private const string Vendor = @"SOFTWARE\SELNOTIX";
        private readonly bool userVendorKeyExisted;

        /// <summary>
        /// Mono shares one registry handle per key: an earlier installation, read or removed, closes the key that the
        /// legacy settings reader (005) keeps open, so the reader is built anew.
        /// </summary>
        public static void FreshSettingsReader()
        {
            typeof(SelnoTix.Legacy.MSettingsManager).GetField("m_Instance", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, null);
        }

        /// <param name="nav2402">Connection string of data set 2 (valid 2024-02-22 to 2024-03-20), e.g. a database of the SQL Server stand-in.</param>
        /// <param name="userName">Name of the user; airport managers and look-up data are kept per user for the run.</param>
        /// <param name="password">The user's password (the back-end stand-in's users: pilot1/secret1, admin1/secret2).</param>
        /// <param name="gis">Connection string of the border-intersection (GIS) data set, e.g. a database of the SQL Server stand-in.</param>
        public Installation(string nav2402 = null, string userName = "pilot1", string password = "secret1", string gis = null)
        {
            FreshSettingsReader();
            SharedPath = Path.Combine(Path.GetTempPath(), "p070", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(SharedPath, "EDDF"));
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Vendor))
                userVendorKeyExisted = key != null;
            using (RegistryKey root = Registry.LocalMachine.CreateSubKey(Vendor))
            {
                root.SetValue("CurrentVersion", "8.0");
                using (RegistryKey install = root.CreateSubKey(@"8.0\InstallRoot"))
                {
                    install.SetValue("AppName", "FlightPlanning");
                    install.SetValue("SharedDataPath", SharedPath);
                    install.SetValue("SqlServerName", "localhost");
                }
                addNav(root, 1, "2401", "2024-01-25", "2024-02-21");
                addNav(root, 2, "2402", "2024-02-22", "2024-03-20", nav2402);
                using (RegistryKey border = root.CreateSubKey(@"8.0\Common\Border\1"))
                {
                    border.SetValue("Name", "World");
                    border.SetValue("ConnectionString", "Data Source=127.0.0.1;Initial Catalog=Border");
                    border.SetValue("ValidFrom", "2020-01-01");
                }
                using (RegistryKey intersection = root.CreateSubKey(@"8.0\Common\BorderIntersection\1"))
                {
                    intersection.SetValue("Name", "World");
                    intersection.SetValue("Directory", "GIS");
                    intersection.SetValue("ConnectionString", gis ?? "Data Source=127.0.0.1;Initial Catalog=GIS");
                }
                using (RegistryKey account = root.CreateSubKey(@"Accounts\1"))
                {
                    account.SetValue("Name", "Frankfurt Air");
                    account.SetValue("ICAO_ID", "EDDF");
                }
            }
            using (RegistryKey users = Registry.CurrentUser.CreateSubKey(Vendor + @"\Users"))
            {
                users.SetValue("CurrentUser", "1");
                using (RegistryKey user = users.CreateSubKey("1"))
                {
                    user.SetValue("UserName", userName);
                    user.SetValue("Password", password);
                    user.SetValue("CurrentAccount", "1");
                }
            }
            // A program references the settings manager's assembly (028), so the manager factory
            // finds it loaded; so does this.
            Assert.NotNull(typeof(SelnoTix.Domain.Configurations.EDomainSettings).Assembly);
            StartApplication();
        }

        /// <summary>The running application keeps the settings it built; started anew, it reads the installation.</summary>
        public static void StartApplication()
        {
            EApplication.StartApplication(new MManagerFactory());
            EApplication.StartApplication(MManagerFactory.Instance);
        }

        private static void addNav(RegistryKey root, int id, string name, string validFrom, string validTo, string connectionString = null)
        {
            using (RegistryKey nav = root.CreateSubKey(@"8.0\Common\NAV2\" + id))
            {
                nav.SetValue("Name", name);
                nav.SetValue("ConnectionString", connectionString ?? "Data Source=127.0.0.1;Initial Catalog=NAV" + name);
                nav.SetValue("ValidFrom", validFrom);
                nav.SetValue("ValidTo", validTo);
                nav.SetValue("Created", validFrom);
            }
        }

        public string SharedPath { get; private set; }

        public string AccountPath
        {
            get { return Path.Combine(SharedPath, "EDDF"); }
        }

        public IUser User
        {
            get { return EApplication.GenericInstance.ApplicationSettings.CurrentUser; }
        }

        public IAccount Account
        {
            get { return User.CurrentAccount; }
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKeyTree(Vendor, false);
            Registry.CurrentUser.DeleteSubKeyTree(userVendorKeyExisted ? Vendor + @"\Users" : Vendor, false);
            Directory.Delete(SharedPath, true);
        }
    }
}
