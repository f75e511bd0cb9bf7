/*
 * Tests AccountClosedCheck. A name starting with a plus after leading spaces gives error 301 and
 * blocks execution. An empty, blank or null account gives 300. Any other name passes with no
 * entries and can execute.
 */
using System.Linq;
using Infrastructure.EnviromenteCheck;
using SelnoTix.Domain.Users;
using Xunit;

namespace SelnoTix.Tests.Infrastructure
{
    public class EnvironmentCheckTests
    {
        [Fact]
        public void AccountNameStartingWithPlusIsClosed()
        {
            // The leading space doesn't hide the plus: the account still counts as closed.
            var result = new AccountClosedCheck(new EAccount { Name = " +Skyways" }).CheckEnvironment();

            var entry = Assert.Single(result.Result);
            Assert.Equal(301, entry.ErrorCode);
            Assert.Equal("PPS acc is closed. Please contact SelnoTix for reactivation.", entry.UserMessage);
            Assert.False(result.CanExecute);
        }

        [Fact]
        public void AccountWithoutNameIsInvalidAndOpenAccountPasses()
        {
            Assert.Equal(300, new AccountClosedCheck(new EAccount { Name = "" }).CheckEnvironment().Result.Single().ErrorCode);
            Assert.Equal(300, new AccountClosedCheck(new EAccount { Name = "  " }).CheckEnvironment().Result.Single().ErrorCode);
            // A null account gives the same 300 entry as an empty or blank name; nothing is
            // thrown.
            Assert.Equal(300, new AccountClosedCheck(null).CheckEnvironment().Result.Single().ErrorCode);

            var open = new AccountClosedCheck(new EAccount { Name = "Skyways" }).CheckEnvironment();
            Assert.Empty(open.Result);
            Assert.True(open.CanExecute);
        }
    }
}
