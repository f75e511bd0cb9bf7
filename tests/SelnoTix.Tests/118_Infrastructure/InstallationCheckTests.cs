using System;
using System.Linq;
using Infrastructure.EnviromenteCheck;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.Infrastructure
{
    [Collection(Installation.Collection)]
    public class InstallationCheckTests
    {
        // A module opens only with a NAV2 data set valid at the date.
        [Fact]
        public void NavDataMustBeValidAtTheDate()
        {
            using (new Installation())
            {
                Assert.Empty(new NavDataCheck(new DateTime(2024, 3, 1)).CheckEnvironment().Result);

                var expired = new NavDataCheck(new DateTime(2030, 1, 1)).CheckEnvironment();
                Assert.Equal(100, expired.Result.Single().ErrorCode);
                Assert.False(expired.CanExecute);
            }
        }

        // The modules' NAV2 check (111, 112) connects to the newest data set valid at the date: it passes with its
        // server running and fails when nothing answers there.
        [Fact]
        public void NavConnectionCheckConnectsToTheNav2Server()
        {
            using (Nav2.Install())
                Assert.Empty(new NavConnectionCheck(Nav2.ValidTime).CheckEnvironment().Result);

            using (new Installation("Data Source=127.0.0.1,1;Initial Catalog=NAV2402;User ID=standin;Password=standin;Connect Timeout=5"))
            {
                var stopped = new NavConnectionCheck(Nav2.ValidTime).CheckEnvironment();
                Assert.False(stopped.CanExecute);
                Assert.InRange(stopped.Result.Single().ErrorCode, 101, 109);
            }
        }

        // When the server of the set that the check tries first is down, another set valid at the date is tried: the
        // check passes with warning 107 only if that set connects, and is refused when it is down too.
        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void NavConnectionCheckFallsBackToAnotherValidSetOnlyIfItConnects(bool otherConnects)
        {
            const string down = "Data Source=127.0.0.1,1;Initial Catalog=NAV2402;User ID=standin;Password=standin;Connect Timeout=5";
            using (new Installation(down))
            using (var sets = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\8.0\Common\NAV2"))
            {
                Action<string, string, string> set = (id, name, value) => { using (var key = sets.CreateSubKey(id)) key.SetValue(name, value); };
                Action restart = () => { Installation.FreshSettingsReader(); Installation.StartApplication(); };
                set("1", "ValidTo", "2024-03-20");
                restart();
                // The check tries the last valid set first, in the order that the registry lists them.
                string first = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetAllValidNavDataSets(Nav2.ValidTime).Last().Name == "2401" ? "1" : "2";
                set(first, "ConnectionString", down);
                set(first == "1" ? "2" : "1", "ConnectionString", otherConnects ? Nav2.ConnectionString : down);
                restart();

                var result = new NavConnectionCheck(Nav2.ValidTime).CheckEnvironment();
                Assert.Equal(otherConnects, result.CanExecute);
                Assert.Equal(otherConnects, result.Result.Any(e => e.ErrorCode == 107));
            }
        }

        // The installed user passes; without a user the check fails with 20.
        [Fact]
        public void TheUserMustBeSetAndInstalled()
        {
            using (var installation = new Installation())
            {
                Assert.Empty(new UserIsAvailable().CheckEnvironment().Result);
                Assert.Empty(new IsUserValidCheck(installation.User).CheckEnvironment().Result);
                Assert.Contains(new IsUserValidCheck(null).CheckEnvironment().Result, e => e.ErrorCode == 20);
            }
        }
    }
}
