using System.Threading;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Legacy.Connectivity;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.DomainAirport
{
    /// <summary>008's weather manager over 105's fetcher and the stand-in's PPS-to-crew-briefing feeds.</summary>
    [Collection("WebServiceFactories")]
    public class AirportWeatherTests
    {
        [Fact]
        public void J8_TheWeatherOfEachAirportFromTheFeeds()
        {
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(StandIn.Url("PPSToCrewBriefingService"));
            Network.IsConnected = true;
            try
            {
                var manager = AirportWeatherManager.GetInstance();
                var loaded = new ManualResetEventSlim();
                manager.WXDataLoaded += (s, e) => loaded.Set();
                manager.UpdateAirportWXList();
                Assert.True(loaded.Wait(60000));
                EAirportWX frankfurt = manager.GetWXForAirportICAO("EDDF");
                Assert.StartsWith("EDDF 150050Z 24012KT", frankfurt.MetarText);
                Assert.StartsWith("LTA EDDF", frankfurt.LtaText);
                Assert.Null(manager.GetWXForAirportICAO("ZZZZ"));
            }
            finally
            {
                Network.IsConnected = false;
            }
        }
    }
}
