using System.IO;
using System.Threading;
using SelnoTix.Domain.Airport;
using SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The weather of the airports in view, fetched in the background from the WX data service (the
    /// stand-in's METARs and TAFs) for the signed-in user (pilot1 of the stand-in's users).
    /// </summary>
    [Collection(Installation.Collection)]
    public class AirportWeatherTests
    {
        [Fact]
        public void EachAddedAirportGetsItsWeatherFromTheWXDataService()
        {
            using (var installation = new Installation(Nav2.ConnectionString))
            using (var fetcher = new AirportWXFetcher { User = installation.User })
            using (var updated = new ManualResetEventSlim())
            {
                // the account's user airports, which the airport manager reads beside NAV2
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "ASNotepad"));
                File.WriteAllText(Path.Combine(installation.AccountPath, "ASNotepad", "userapt.csv"), "ID;Name;Lat;Lon;Var;Elev;RwyL;Iata;Remarks;Fir\r\n");
                WebServiceFactoryFacade.RegisterWXDataService(StandIn.Url("WXDataService"));
                fetcher.WXUpdated += (s, e) => updated.Set();
                fetcher.AddAirport(AirportManager.GetInstance(Nav2.ValidTime, installation.User).GetAirportByICAO("EDDF"));
                fetcher.UpdateAll();

                Assert.True(updated.Wait(60000));
                SpinWait.SpinUntil(() => !fetcher.IsBusy, 10000);
                Assert.Contains("EDDF 150050Z 24012KT", fetcher.GetWXTextForAllAirports());
            }
        }
    }
}
