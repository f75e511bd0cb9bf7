using System;
using System.Linq;
using Infrastructure.EnviromenteCheck;
using SelnoTix.Tests.DomainASLocation;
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
