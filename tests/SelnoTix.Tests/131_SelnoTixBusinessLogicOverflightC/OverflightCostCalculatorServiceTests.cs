/*
 * Tests overflight cost calculation from tariff packages that OfcTestData writes to temporary
 * folders. The service prices FIR segments and the terminal charge in a chosen currency, and it
 * also accepts a folder of packages. The logger prefixes its messages. The PPS8 calculator
 * resolves a route string through the NAV2 look-up before pricing each FIR. The cost classes join
 * the installation collection, so packages load one at a time.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.BusinessLogic.OverflightCost;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.PPS8Integration;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    /// <summary>013's decryption shares one hasher and cipher between threads, so packages load one at a time: the tests
    /// that load them join the collection of the registry tests, as 136 loads its package on an installation.</summary>
    [Collection(SelnoTix.Tests.DomainASLocation.Installation.Collection)]
    public class OverflightCostCalculatorServiceTests
    {
        /// <summary>
        /// One folder per test run, so packages of earlier runs are never picked up; nothing here
        /// deletes it.
        /// </summary>
        static readonly string Folder = Path.Combine(Path.GetTempPath(), "ofc131-" + Guid.NewGuid().ToString("N"));

        [Fact]
        public void RouteOverTwoFirsIsPricedInDollarsFromThePackage()
        {
            var path = OfcTestData.WritePackage(Path.Combine(Folder, "one", "tariff.zip"), DateTime.UtcNow);
            var service = OverflightCostCalculatorService.CreateCalculator(path, null, null);
            var result = service.Calculate(110000, "A320", "EDDF", "LFPG", "USD", new[]
            {
                new OverflightCostSegment("EDGG", 300, 290),
                new OverflightCostSegment("LFFF", 200, 190)
            });
            // EUR 760 and 185 en route, 200 terminal at EDDF; 1 EUR = 1.1 USD
            Assert.Equal(new[] { 836.0, 203.5 }, result.OverflightCostResults.Select(x => Math.Round(x.Cost, 6)));
            // The terminal charge takes the same rate: 200 EUR × 1.1 = 220 USD, so the total is
            // 836 + 203.5 + 220 = 1259.5.
            Assert.Equal(220, result.TerminalChargeResult.Cost, 6);
            Assert.Equal(1259.5, result.TotalCost, 6);
            Assert.Equal("FR", result.OverflightCostResults[1].Country.Code);
            Assert.Equal("France", result.OverflightCostResults[1].Country.Name);
            Assert.Equal(200, result.OverflightCostResults[1].Distance);
            // Asked in EUR, the same EDGG segment costs 760, the figure that gave 836 in dollars.
            Assert.Equal(760, service.Calculate(110000, "A320", "EDDF", "LFPG", "EUR", new[] { new OverflightCostSegment("EDGG", 300, 290) }).OverflightCostResults[0].Cost);
        }

        [Fact]
        public void AssetsFolderGivesItsNewestValidPackage()
        {
            var dir = Path.Combine(Folder, "assets");
            OfcTestData.WritePackage(Path.Combine(dir, "a.zip"), DateTime.UtcNow.AddDays(-1));
            OfcTestData.WritePackage(Path.Combine(dir, "b.zip"), DateTime.UtcNow, "AUTHORITIES");
            var service = OverflightCostCalculatorService.CreateCalculator(dir, null, null);
            // Removing the 200 terminal charge leaves the 760 en-route cost, the same figure the
            // single package gives.
            Assert.Equal(760, service.Calculate(110000, "A320", "EDDF", "LFPG", "EUR", new[] { new OverflightCostSegment("EDGG", 300, 290) }).TotalCost - 200);

            Directory.CreateDirectory(Path.Combine(Folder, "empty"));
            // A folder with no package makes CreateCalculator throw OverflightCostException rather
            // than return a calculator.
            Assert.Throws<OverflightCostException>(() => OverflightCostCalculatorService.CreateCalculator(Path.Combine(Folder, "empty"), null, null));
        }
    }

    [Collection("ASErrorHandling")]
    public class OverflightCalculationLoggerTests
    {
        [Fact]
        public void CalculationLogGoesToTheOfcLogWithItsPrefix()
        {
            // the program configures logging at its start; 035's test log does it here
            var file = Path.Combine(SelnoTix.Tests.ErrorHandling.LogFile.Folder, "ofc.log");
            // The logger writes to the file passed to GetLogger, which the test then reads back.
            var logger = new OverflightCalculationLogger(ASLogManager.Instance.GetLogger("OFC131", file));
            // The braces appear in the log as written, so the message is not used as a format
            // string.
            logger.Error("no rate for {XYZ}");
            logger.Info("done");
            var text = SelnoTix.Tests.ErrorHandling.LogFile.Read(file);
            Assert.Contains("Overflight Calculation - no rate for {XYZ}", text);
            Assert.Contains("Overflight Calculation - done", text);
        }
    }
}

namespace SelnoTix.Tests.OverflightCost
{
    /// <summary>The PPS8 calculator as 136 initialises it: 129's look-up, the NAV2 FIRs of <see cref="NavigationDataManager.Nav2"/> and a package of OfcTestData.</summary>
    [Collection(SelnoTix.Tests.DomainASLocation.Installation.Collection)]
    public class PPS8OverflightCostCalculatorTests
    {
        [Fact]
        public void RouteChargesPerFirOfTheResolvedRoute()
        {
            string conn = NavigationDataManager.Nav2.ConnectionString;
            // The airspace look-up over this data set finds exactly two areas, EDGG and EDMM.
            Assert.Equal(new[] { "EDGG", "EDMM" }, new AirspaceLookup(conn).GetAllAreas().Select(a => a.Info.Code).OrderBy(c => c));
            var package = OfcTestData.WritePackage(Path.Combine(Path.GetTempPath(), "ofc131-" + Guid.NewGuid().ToString("N"), "tariff.zip"), DateTime.UtcNow);
            var calculator = new SelnoTix.BusinessLogic.OverflightCost.OverflightCostCalculator();
            // Initialize hands over the look-up, the connection, the package and a log path, which
            // CalculateOverflightCost then uses.
            calculator.Initialize(new NavLookup.NavLookupService(conn), conn, package, Path.Combine(Path.GetTempPath(), "ofc131.log"));

            var result = calculator.CalculateOverflightCost("EDDF", "EDDM", 350, "ANEKI UL975 TABUM", "A320", 110000, new SelnoTix.Utility.ASUnits.Currency.Euro());
            var langen = result.OverflightCosts.Single(c => c.FirIcaoCode == "EDGG");
            // EDGG is priced at 2.5 per distance unit plus 10, checked to one decimal; a distance
            // of 300 would give 2.5 × 300 + 10 = 760, the figure of the first test.
            Assert.Equal(2.5 * langen.Distance + 10, langen.Cost.BaseValue, 1);
            Assert.Equal("DE", langen.FirCountryCode);
            Assert.Equal(200, result.TerminalChargeCost.BaseValue, 6);
            // a currency other than dollar or euro is priced in euros, and the costs say so
            var other = calculator.CalculateOverflightCost("EDDF", "EDDM", 350, "ANEKI UL975 TABUM", "A320", 110000, new Moq.Mock<SelnoTix.Utility.ASUnits.Currency.ICurrencyUnit>().Object);
            Assert.IsType<SelnoTix.Utility.ASUnits.Currency.Euro>(other.TotalFlightCost.Unit);
            Assert.IsType<SelnoTix.Utility.ASUnits.Currency.Euro>(other.OverflightCosts.First().Cost.Unit);

            // A route element that cannot be resolved yields a result carrying a route error
            // message rather than an exception.
            var failed = calculator.CalculateOverflightCost("EDDF", "EDDM", 350, "ANEKI XQZ99 TABUM", "A320", 110000, new SelnoTix.Utility.ASUnits.Currency.Euro());
            Assert.False(string.IsNullOrEmpty(failed.RouteErrorMessage));
        }
    }
}
