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
        // J9: a module opens only with a NAV2 data set valid at the date.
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

        // J9: the modules' NAV2 check (111, 112) connects to the newest data set valid at the date: it passes with its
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

        // J7: the installed user passes; without a user the check fails with 20.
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
