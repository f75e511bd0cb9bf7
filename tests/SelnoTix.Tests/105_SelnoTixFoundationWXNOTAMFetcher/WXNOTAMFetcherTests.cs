using System;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.WX_NOTAM_Fetcher;
using SelnoTix.Legacy.Connectivity;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.WXNOTAMFetcher
{
    /// <summary>
    /// The weather feeds through the PPS-to-crew-briefing service of the stand-in, online as the
    /// program sets it at its start.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class WXNOTAMFetcherTests : IDisposable
    {
        public WXNOTAMFetcherTests()
        {
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(StandIn.Url("PPSToCrewBriefingService"));
            Network.IsConnected = true;
        }

        public void Dispose()
        {
            Network.IsConnected = false;
        }

        // One "ICAO;METAR" line per station, characters that are not plain ASCII left out.
        [Fact]
        public void AllMetarsComeAsOneLinePerStation()
        {
            string metars = WX_NOTAM_Fetcher.GetAllMetars();

            Assert.Contains("EDDF;EDDF 150050Z 24012KT 9999 FEW030 05/01 Q1012 NOSIG", metars.Split('\n'));
            Assert.Contains("KJFK;KJFK 150051Z 31010KT 10SM SCT250 M02/M09 A3012 RMK AO2 T10221089\n", metars);
        }

        [Fact]
        public void AllTafsAndLtasComeFromTheirFeeds()
        {
            Assert.Contains("EGLL;TAF EGLL 142300Z 1500/1606", WX_NOTAM_Fetcher.GetAllTafs());
            Assert.StartsWith("EDDF;LTA EDDF 1500/1706", WX_NOTAM_Fetcher.GetAllLtas());
        }

        [Fact]
        public void OfflineOrUnreachableServiceGivesNull()
        {
            Network.IsConnected = false;
            Assert.Null(WX_NOTAM_Fetcher.GetAllMetars());

            Network.IsConnected = true;
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService("http://127.0.0.1:1/PPSToCrewBriefingService");
            Assert.Null(WX_NOTAM_Fetcher.GetAllTafs());
        }

        [Fact]
        public void RetiredAirportLookupsThrow()
        {
            Assert.Throws<NotImplementedException>(() => WX_NOTAM_Fetcher.GetWXForAptICAO("EDDF"));
            Assert.Throws<NotImplementedException>(() => WX_NOTAM_Fetcher.GetNOTAMForAptICAO("EDDF"));
        }
    }
}

namespace SelnoTix.Tests.WXNOTAMFetcher
{
    /// <summary>
    /// The newest grid wind file in the MET folder of the installation that the program's
    /// application settings describe (a minimal one in the registry, removed afterwards).
    /// </summary>
    [Collection(DomainASLocation.Installation.Collection)]
    public class WindDataAvailabilityTests
    {
        [Fact]
        public void NewestGridWindFileGivesTheDate()
        {
            string[] files = { "d2026121418.dmi", "dQ121512.dmi", "d2026121506.dmi", "x2027010100.dmi" };
            string metDir = null;
            try
            {
                using (new DomainASLocation.Installation())
                {
                    SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                    metDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.METDataPath.Path;
                    System.IO.Directory.CreateDirectory(metDir);
                    foreach (string file in files)
                        System.IO.File.WriteAllText(System.IO.Path.Combine(metDir, file), "");

                    // "Q" is 2026 in the short names; x... is no grid wind file.
                    Assert.Equal(new DateTime(2026, 12, 15, 12, 0, 0), WX_NOTAM_Fetcher.GetWindDataAvailability());
                }
            }
            finally
            {
                foreach (string file in files)
                    if (metDir != null)
                        System.IO.File.Delete(System.IO.Path.Combine(metDir, file));
            }
        }
    }
}
