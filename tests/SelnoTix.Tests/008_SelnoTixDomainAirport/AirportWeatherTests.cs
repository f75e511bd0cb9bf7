using System;
using System.Threading;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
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
        public void TheWeatherOfEachAirportFromTheFeeds()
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

        // The temperature and wind that the runway analysis (112) takes from a METAR with a runway visual range and
        // wind in metres per second.
        [Fact]
        public void TemperatureAndWindOfAMetarWithRunwayVisualRange()
        {
            var wx = new EAirportWX("LOWW", "LOWW 150050Z 29006MPS 0800 R29/0900N FG 12/11 Q1013", "", "");
            Assert.Equal(12, wx.TemperatureC);
            Assert.Equal("290/06", wx.WindString);
        }

        // An airport's NOTAMs, as the airport pickers (112, 116) ask the weather manager for them, come from the
        // back-end's airport NOTAM call with the user's credentials, under a line with the airport's code.
        [Fact]
        public void TheNotamsOfAnAirportFromTheBackEnd()
        {
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService(StandIn.Url("EROPSAltsSpecifierService"));
            var user = new EUser(1, new EUserName("pilot1"), "secret1", null);
            string[] lines = AirportWeatherManager.GetInstance().GetNotamForAirport(user, "EDDF").Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal(new[] { "EDDF", "A1234/26 RWY 07C/25C CLSD 2200-0400 DAILY", "A1240/26 TWY N7 CLSD" }, lines);
        }
    }
}
