using System.IO;
using System.Linq;
using Infrastructure.EnviromenteCheck;
using SelnoTix.Domain.Users;
using SelnoTix.FlightList;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.Infrastructure
{
    [Collection(Installation.Collection)]
    public class ModuleFrameworkTests
    {
        // Before the flight list opens, its checks ask for the account's shared data with its Assets, GIS and
        // Configuration folders (an account whose folder is missing fails with 200 alone), and for its CSV files: an
        // account without them is offered the repair.
        [Fact]
        public void CorporateDataChecksOfTheFlightListModule()
        {
            using (var installation = new Installation())
            {
                var checks = new FlightListModuleSpecification().GenerateEnviromenteChecks(installation.User).ToList();
                var corporate = checks.OfType<CoroporateDataIsAvailableCheck>().Single();

                Assert.Equal(new[] { 201, 202, 203 }, corporate.CheckEnvironment().Result.Select(e => e.ErrorCode));
                foreach (string folder in new[] { "Assets", "GIS", "Configuration" })
                    Directory.CreateDirectory(Path.Combine(installation.AccountPath, folder));
                Assert.True(corporate.CheckEnvironment().CanExecute);

                var elsewhere = new CoroporateDataIsAvailableCheck(new EAccount(9, "ZZZZ", "Nowhere", new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(installation.SharedPath, "ZZZZ")), false)).CheckEnvironment();
                Assert.Equal(200, elsewhere.Result.Single().ErrorCode);
                Assert.False(elsewhere.CanExecute);

                var csv = checks.OfType<IsCSVDataValidCheck>().Single().CheckEnvironment();
                var csvEntry = Assert.Single(csv.Result);
                Assert.Equal(201, csvEntry.ErrorCode);
                Assert.True(csvEntry.ShouldRequestRepair, csvEntry.UserMessage);
            }
        }
    }
}
