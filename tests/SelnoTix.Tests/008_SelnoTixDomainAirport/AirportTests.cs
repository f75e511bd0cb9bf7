/*
 * Exercises the airport manager over an installation from Nav2.Install, which holds the NAV2 data
 * and the account's user airport file. It also covers the additional information manager and a
 * flight's data filler, both reading per-account CSV files. Each test opens its own installation
 * in a using block, so the installation is disposed when the test ends. The Collection attribute
 * puts these tests in Installation.Collection, so xUnit runs them one after another rather than in
 * parallel. The account files are always written before the manager or filler that reads them is
 * created.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Length;
using Xunit;

namespace SelnoTix.Tests.DomainAirport
{
    /// <summary>008's airport manager over the NAV2 data set of <see cref="Nav2"/> and the account's userapt.csv.</summary>
    [Collection(Installation.Collection)]
    public class AirportTests
    {
        /// <summary>
        /// The one semicolon-separated user airport row adds ZZZA named Farm Strip, which later
        /// shows up next to the NAV2 airports.
        /// </summary>
        private static Installation Install() => Nav2.Install("ZZZA;Farm Strip;49.8;9.1;2;500;20;ZZA;;EDGG\r\n");

        [Fact]
        public void TheManagerMergesNav2AndUserAirports()
        {
            using (var installation = Install())
            {
                AirportManager manager = AirportManager.GetInstance(Nav2.ValidTime, installation.User);
                // Asking again three hours later for the same user returns the same object, so the
                // manager is cached rather than built on each call.
                Assert.Same(manager, AirportManager.GetInstance(Nav2.ValidTime.AddHours(3), installation.User));
                Assert.Equal("FRA", manager.GetAirportByICAO("EDDF").IATA);
                Assert.Equal("MUC", manager.GetAirportByIATA("MUC").IATA);
                Assert.Equal("Farm Strip", manager.GetAirportByICAO("ZZZA").Name);
                // Six NAV2 airports plus the user row ZZZA; both sides are sorted, so the check
                // does not depend on the manager's order.
                Assert.Equal(new[] { "EDDF", "EDDM", "EGLL", "EKCH", "KJFK", "KLAX", "ZZZA" }, manager.GetAllAirports().Select(a => a.Identifier).OrderBy(i => i));
                // The prefix EDD picks only EDDF and EDDM out of the seven airports.
                Assert.Equal(new[] { "EDDF", "EDDM" }, manager.GetAirports("EDD", true).Keys.OrderBy(k => k));
            }
        }

        [Fact]
        public void SpatialSearch_Runways_AndStars()
        {
            using (var installation = Install())
            {
                AirportManager manager = AirportManager.GetInstance(Nav2.ValidTime, installation.User);
                IAirport frankfurt = manager.GetAirportByICAO("EDDF");
                // A search centred on Frankfurt's own position returns Frankfurt alone, so Munich
                // and ZZZA fall outside it.
                var found = manager.GetAirportsFromSpatialSearch(null, new ASPoint(frankfurt.Position), 100, ASLength.Create(new Feet(), 10000));
                Assert.Equal("EDDF", Assert.Single(found).Identifier);
                Assert.Equal("RW25C", Assert.Single(manager.GetRunways(frankfurt, "25", ASLength.Create(new Feet(), 0))).Identifier);
                IAirport munich = manager.GetAirportByICAO("EDDM");
                // Single first proves that Munich has exactly one runway; the STAR list for that
                // runway then holds only MIQ1A.
                Assert.Equal("MIQ1A", Assert.Single(manager.GetSTARListForAirport(munich, munich.Runways.Single())).Identifier);
            }
        }

        [Fact]
        public void AdditionalAirportInformationFromTheAccountsFiles()
        {
            using (var installation = Install())
            {
                string dir = Path.Combine(installation.AccountPath, "AirportData");
                Directory.CreateDirectory(dir);
                // A header plus one EDDF row: SID 12, STAR 15, category B, Y in SIDSTARINATC and a
                // comment.
                File.WriteAllText(Path.Combine(dir, "aptdata.csv"), "ICAO;SID;STAR;CAT;X;Y;SIDSTARINATC;COMMENT\r\nEDDF;12;15;B;;;Y;Slot airport\r\n");
                File.WriteAllText(Path.Combine(installation.AccountPath, "addinfo.csv"), "ICAO;F1;T1;F2;T2;F3;T3;F4;T4;F5;T5\r\nEDDF;121.9;Ground;;;;;;;;\r\n");
                var manager = MAdditionalAirportInformationManager.CreateManagerInstance(installation.User);
                var info = manager.GetAdditionalAirportInfoByAirportICAOCode("EDDF");
                // The SID distance is kept as the text from the file, not as a number.
                Assert.Equal("12", info.SIDDistance);
                // Y in the SIDSTARINATC column reads as true.
                Assert.True(info.ShouldUseSIDSTARInATC);
                Assert.Equal("Slot airport", info.Comment);
                // Frequency1 comes from the F1 column of addinfo.csv, not from aptdata.csv.
                Assert.Equal("121.9", info.FrequencyInformation.Frequency1);
            }
        }

        // The flight's pre-calculation filler (036) takes the SID/STAR rules and extra distances of its airports;
        // a distance that is no number counts as 0.
        [Fact]
        public void TheFlightTakesItsAirportsSidStarDistances()
        {
            using (var installed = new SelnoTix.Tests.DomainASFlight.InstalledFlight())
            {
                string dir = Directory.CreateDirectory(Path.Combine(installed.AccountPath, "AirportData")).FullName;
                // The SID values asserted below match the EDDF row and the STAR values match the
                // EDDM row; EDDF's STAR value 15 is not used, so the flight departs EDDF and lands
                // at EDDM.
                File.WriteAllText(Path.Combine(dir, "aptdata.csv"), "ICAO;SID;STAR;CAT;X;Y;SIDSTARINATC;COMMENT\r\nEDDF;12;15;B;;;Y;\r\nEDDM;7;9nm;A;;;N;\r\n");
                // addinfo.csv holds only its header, so it has no frequency rows.
                File.WriteAllText(Path.Combine(installed.AccountPath, "addinfo.csv"), "ICAO;F1;T1;F2;T2;F3;T3;F4;T4;F5;T5\r\n");
                var flight = installed.Flight();
                new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.AptDataDataFiller(flight.User).FillData(flight, null);
                Assert.True(flight.IncludeSIDInATCRoute);
                // N in EDDM's SIDSTARINATC column gives false for the STAR.
                Assert.False(flight.IncludeSTARInATCRoute);
                Assert.Equal(12, flight.AdditionalSIDDistance);
                Assert.Equal(0, flight.AdditionalSTARDistance);
            }
        }

        [Fact]
        public void AMissingUserAirportFileIsReported()
        {
            // A new GUID-named directory under the temp path, so it is empty and has no
            // userapt.csv.
            string dir = Path.Combine(Path.GetTempPath(), "p008", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            Assert.Throws<AirportUserAirportFileNotFoundException>(() => new MUserAirportCSVAdapter(dir));
        }

        [Theory]
        [InlineData("EDDF", true)]
        [InlineData("EDD", false)]
        [InlineData(null, false)]
        public void AirportIdentifiers(string identifier, bool valid)
        {
            // A four-letter code passes and three letters fail; null gives false instead of
            // throwing.
            Assert.Equal(valid, AirportIdentifierValidation.IsAirportIdentifierValid(identifier));
        }
    }
}
