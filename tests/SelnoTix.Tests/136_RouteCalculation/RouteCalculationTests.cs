/*
 * Tests the overflight cost calculator as the route calculation manager hands it out. With Nav2
 * installed, a tariff package is written into the overflight-cost assets folder and the calculator
 * type is registered in the manager's container. The test then checks that the same instance comes
 * back for the same user on a later day and that it prices a route through EDGG.
 */
using System.IO;
using System.Linq;
using ASConfiguration;
using RouteCalculation;
using SelnoTix.BusinessLogic.OverflightCost;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Tests.OverflightCost;
using Unity;
using Xunit;

namespace SelnoTix.Tests.RouteCalculationManagerTests
{
    /// <summary>136 as the shell (113) sets it up: 131's calculator registered, the package in the overflight-cost assets folder.</summary>
    [Collection(Installation.Collection)]
    public class RouteCalculationTests
    {
        [Fact]
        public void OneInitialisedCalculatorPerUserAndNav2DataSet()
        {
            using (var installation = Nav2.Install())
            {
                // The package is written into the assets folder that the application settings
                // give.
                string assets = EApplication.GenericInstance.ApplicationSettings.GetOverflightCostAssetsPath();
                string package = OfcTestData.WritePackage(Path.Combine(assets, "tariff136.zip"), System.DateTime.UtcNow);
                try
                {
                    // The type has to be registered before the first GetOverflightCostCalculator
                    // call, which resolves the calculator from this container.
                    RouteCalculationManager.Calculators.RegisterType<IOverflightCostCalculator, OverflightCostCalculator>();
                    RouteCalculationManager.SetLogFilePath(Path.Combine(Path.GetTempPath(), "ofc136.log"));
                    IOverflightCostCalculator calculator = RouteCalculationManager.GetOverflightCostCalculator(Nav2.ValidTime, installation.User);
                    // The same user a day later gets the same initialised calculator.
                    Assert.Same(calculator, RouteCalculationManager.GetOverflightCostCalculator(Nav2.ValidTime.AddDays(1), installation.User));
                    // This is the route that ATCRouteResolverManagerTests resolves through EDGG
                    // and EDMM, so EDGG must appear among the costs.
                    var result = calculator.CalculateOverflightCost("EDDF", "EDDM", 350, "ANEKI UL975 TABUM", "A320", 110000, new SelnoTix.Utility.ASUnits.Currency.Euro());
                    Assert.Contains("EDGG", result.OverflightCosts.Select(c => c.FirIcaoCode));
                }
                finally
                {
                    // The package is deleted even when an assertion fails, so later tests find no
                    // extra tariff in the assets folder.
                    File.Delete(package);
                }
            }
        }
    }
}
