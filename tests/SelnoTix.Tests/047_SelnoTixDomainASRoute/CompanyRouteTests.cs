/*
 * Writes company routes through MCompanyRouteRepository and its adapter into the fixed-width file
 * PPSRoute.pps of the account folder, then reads them back through a second adapter, as another
 * reader would. Other tests delete a route, which rewrites the rest, and make backups that shift
 * numbered copies. The second class checks the editor's lock file: when another user holds a write
 * lock, this user is given a read lock and then removes it. Each test works in a fresh Nav2
 * installation.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Business.Configuration;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.Mediator;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.DomainASRoute
{
    /// <summary>
    /// The company route file PPSRoute.pps of a route folder, written and read through the
    /// repository as the route editor does, and its rotating backups.
    /// </summary>
    [Collection(Installation.Collection)]
    public class CompanyRouteTests
    {
        private static MCompanyRouteRepository NewRepository(Installation installation, string folder)
        {
            // Each repository gets its own adapter over the given folder for the installation's
            // user.
            return new MCompanyRouteRepository(new MCompanyRouteAdapter(folder, installation.User));
        }

        [Fact]
        public void CreatedRouteIsReadBackFromTheFixedWidthFile()
        {
            using (var installation = Nav2.Install())
            {
                var folder = installation.AccountPath;
                var repository = NewRepository(installation, folder);

                var id = repository.CreateRoute(new ClsRouteListItem { Adep = "EDDF", Dest = "EGLL", RouteName = "FRALON", RouteType = "A", RouteVariant = "1", Flightlevel = "350", Route = "DCT KERAX DCT", Remarks = "daily" });

                var line = File.ReadAllLines(Path.Combine(folder, "PPSRoute.pps")).Single();
                // Fixed columns: departure, space, destination, space, route name padded to ten
                // characters, then type A and variant 1, giving 22 characters.
                Assert.Equal("EDDF EGLL FRALON    A1", line.Substring(0, 22));
                // The returned id, a 36-character GUID string, is stored from column 167.
                Assert.Equal(id, line.Substring(167, 36));

                var reader = new MCompanyRouteAdapter(folder, installation.User);
                // A second adapter reads the file on its own, so these values come from the file.
                var read = new MCompanyRouteRepository(reader).GetAllClsRouteListItem(true).Single();
                Assert.Equal(id, read.RouteUniqueId);
                Assert.Equal("EGLL", read.Dest);
                Assert.Equal("DCT KERAX DCT", read.Route);
                Assert.Equal("daily", read.Remarks);
                var stored = repository.GetClsStoredRoute(id);
                Assert.Equal("DCT KERAX DCT", stored.Route);
                Assert.Equal("350", stored.FL);
                Assert.True(repository.DoesCityPairRouteExist("EDDF", "EGLL"));
                // The city-pair check is directional: the reverse pair has no route.
                Assert.False(repository.DoesCityPairRouteExist("EGLL", "EDDF"));

                // A change to the file makes the reader's next plain load read it again.
                repository.CreateRoute(new ClsRouteListItem { Adep = "EGLL", Dest = "EDDF", RouteName = "LONFRA", Flightlevel = "360", Route = "DCT" });
                // The reader may not see the new line at once, so the test polls every 200 ms for
                // up to 20 seconds before asserting two routes.
                var deadline = DateTime.Now.AddSeconds(20);
                while (reader.GetAllClsStoredRoute().Count() != 2 && DateTime.Now < deadline) System.Threading.Thread.Sleep(200);
                Assert.Equal(2, reader.GetAllClsStoredRoute().Count());
            }
        }

        // Deleting a route rewrites the others with their ids, filing flags, SIDs and STARs.
        [Fact]
        public void DeletingARouteKeepsTheOtherRoutesIds()
        {
            using (var installation = Nav2.Install())
            {
                var folder = installation.AccountPath;
                var repository = NewRepository(installation, folder);
                var kept = repository.CreateRoute(new ClsRouteListItem { Adep = "EDDF", Dest = "LFPG", RouteName = "FRAPAR", Flightlevel = "300", Route = "DCT" });
                var deleted = repository.CreateRoute(new ClsRouteListItem { Adep = "EDDF", Dest = "LIRF", RouteName = "FRAROM", Flightlevel = "300", Route = "DCT" });
                var item = repository.GetClsRouteListItem(kept);
                item.SIDIdent = "ANEK1A";
                item.STARIdent = "TABU2B";
                item.UseSpecifiedATCRoutingForFiling = true;
                // The kept route gets a SID, a STAR and the filing flag before the other route is
                // deleted.
                repository.UpdateRoute(item);

                Assert.True(repository.DeleteRoute(deleted));

                // A fresh repository reads the file, so the rewrite itself must have kept the id
                // and the three values.
                var read = NewRepository(installation, folder).GetAllClsRouteListItem(true).Single();
                Assert.Equal(new object[] { kept, "ANEK1A", "TABU2B", true }, new object[] { read.RouteUniqueId, read.SIDIdent, read.STARIdent, read.UseSpecifiedATCRoutingForFiling });
            }
        }

        [Fact]
        public void BackupsRotateThroughNumberedCopies()
        {
            using (var installation = Nav2.Install())
            {
                var folder = installation.AccountPath;
                var repository = NewRepository(installation, folder);
                repository.CreateRoute(new ClsRouteListItem { Adep = "EDDF", Dest = "LFPG", RouteName = "FRAPAR", Flightlevel = "300", Route = "DCT" });

                // The first backup copies the current file to PPSRoute.001.
                repository.CreateCompanyRouteBackup();
                var first = File.ReadAllText(Path.Combine(folder, "PPSRoute.001"));
                repository.CreateRoute(new ClsRouteListItem { Adep = "EDDF", Dest = "LIRF", RouteName = "FRAROM", Flightlevel = "300", Route = "DCT" });
                repository.CreateCompanyRouteBackup();

                // The second backup moves the old .001 to .002 and copies the current file, with
                // both routes, into .001.
                Assert.Equal(first, File.ReadAllText(Path.Combine(folder, "PPSRoute.002")));
                Assert.Equal(File.ReadAllText(Path.Combine(folder, "PPSRoute.pps")), File.ReadAllText(Path.Combine(folder, "PPSRoute.001")));
            }
        }
    }
}

namespace SelnoTix.Tests.DomainASRoute
{
    /// <summary>
    /// The route editor's lock file PPSRoute.lock in the account's shared folder.
    /// </summary>
    [Collection(Installation.Collection)]
    public class CompanyRoutesEditorLockTests
    {
        [Fact]
        public void AnotherUsersWriteLockLeavesTheEditorReadOnly()
        {
            using (var installation = Nav2.Install())
            {
                var user = installation.User;
                // as the shell does at startup (113 App.xaml.cs)
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                var lockFile = Path.Combine(installation.AccountPath, "PPSRoute.lock");
                // A line in the form user, GUID, access type, Write marks another user's write
                // lock.
                File.WriteAllText(lockFile, "OTHER," + Guid.NewGuid() + ",CompanyRoutesEditorInWindow,Write\r\n");
                // The Features setting RouteDatabaseLocking set to 1 switches the lock file on for
                // this account.
                File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration")).FullName, "CorporateSettings.xml"),
                    "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"RouteDatabaseLocking\" Value=\"1\"/></SettingsDivision></CorporateSettings>");
                WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
                // Configuration is set up with the shared folder, a local web configuration URL
                // and a cache folder before the manager is used.
                Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                    Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
                try
                {
                    var manager = CompanyRoutesEditorManager.Instance;
                    manager.GetCompanyRouteRepository(user);

                    var result = manager.SetLock(user, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow);

                    // The other user's write lock makes SetLock answer DataLocked.
                    Assert.Equal(CompanyRoutesEditorManagerResultTypes.DataLocked, result.ResultType);
                    var name = user.UserName.ToString().ToUpper();
                    // The user still gets a line of its own, named in upper case and marked Read.
                    Assert.Contains(File.ReadAllLines(lockFile), l => l.StartsWith(name + ",") && l.EndsWith(",Read"));
                    manager.ReleaseLock(user);
                    // ReleaseLock removes every line of this user and leaves the other user's line
                    // alone.
                    Assert.DoesNotContain(File.ReadAllLines(lockFile), l => l.StartsWith(name + ","));
                }
                finally
                {
                    // Resets the user configuration for account EDDF so later tests in the
                    // collection do not see this test's settings.
                    Config.ResetUserConfiguration(new User(user.UserNameString, user.Password, new Account("EDDF")));
                }
            }
        }
    }
}
