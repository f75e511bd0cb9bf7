using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ASRaimPrediction.Entity;
using ASRaimPrediction.Mediator;
using ConfigurationUtilities;
using SelnoTix.Domain.ASFlight.Entity.FlightRaimSettings;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits.Time;
using Xunit;

namespace SelnoTix.Tests.RaimPrediction
{
    /// <summary>045's RAIM prediction with the account's settings (division RaimPrediction of CorporateSettings.xml).</summary>
    [Collection(Installation.Collection)]
    public class RaimPredictionTests
    {
        private static InstalledFlight Install()
        {
            var installed = new InstalledFlight();
            File.WriteAllText(Path.Combine(installed.AccountPath, "Configuration", "CorporateSettings.xml"),
                "<CorporateSettings><SettingsDivision Name=\"RaimPrediction\">" +
                "<Setting Key=\"PredictionProvider\" Value=\"DWInternational\"/><Setting Key=\"User\" Value=\"dwiuser\"/><Setting Key=\"Password\" Value=\"dwipass\"/>" +
                "<Setting Key=\"RNPDep\" Value=\"1\"/><Setting Key=\"RNPDest\" Value=\"0.3\"/><Setting Key=\"RNPEnroute\" Value=\"2\"/><Setting Key=\"RNPAlt\" Value=\"0.5\"/>" +
                "<Setting Key=\"MaskAngle\" Value=\"5\"/><Setting Key=\"IntervalMinutes\" Value=\"5\"/><Setting Key=\"OffsetCount\" Value=\"2\"/><Setting Key=\"OffsetMinutes\" Value=\"15\"/>" +
                "</SettingsDivision></CorporateSettings>");
            return installed;
        }

        private static EAircraftRaimSettings Receiver(string algorithm) =>
            new EAircraftRaimSettings { AircraftName = "FBO450", Receiver = "145_146", Algorithm = algorithm, BaroAided = true };

        // The account's provider (DW International) gives the manager its adapter, one manager per user; the
        // RAIM module licence (072's check, which refuses here) keeps prediction off, so the request is answered with
        // nothing and no flight data is read or sent.
        [Fact]
        public void TheAccountsProviderIsTaken_AndTheLicenceKeepsThePredictionOff()
        {
            using (var installed = Install())
            {
                var user = installed.Installation.User;
                var manager = MRaimPredictionManager.Instance(user);
                Assert.Same(manager, MRaimPredictionManager.Instance(user));
                Assert.False(manager.IsEnabled(user.CurrentAccount.Name));
                Assert.Null(manager.GetRaimPrediction(new ERaimPredictionRequest(user, Receiver("FDE"), "SKY123", "OYKAA", null, null, null)));
            }
        }

        // Without a provider in the account's settings the manager has no adapter, and a request is answered with nothing.
        [Fact]
        public void WithoutAProviderTheRequestIsAnsweredWithNothing()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                Assert.Null(MRaimPredictionManager.Instance(user).GetRaimPrediction(new ERaimPredictionRequest(user, Receiver("FDE"), "SKY123", "OYKAA", null, null, null)));
            }
        }

        // The request that would be sent for a calculated flight: the account's provider login, receiver and
        // algorithm, the destination route from the departure airport, and the airports with their times and RNP.
        [Fact]
        public void TheRequestOfACalculatedFlight()
        {
            using (var installed = Install())
            {
                var user = installed.Installation.User;
                var log = CalculatedFlight.Calculate(installed);
                log.TripPackage.TimePackage.Alternate1Time = ASTime.Create<Second>(70 * 60);
                var adapter = new MRaimPredictionAdapterDWI(user, RaimPredictionConverter.ConvertRaimSettings(ConfigurationHelper.GetConfiguration(user).RaimPrediction));
                var request = XElement.Parse(adapter.GetRequestXml(user, Receiver("FDE"), "SKY123", "OYKAA", log, installed.Airport("EGLL"), null));

                Assert.Equal("dwiuser", request.Element("User").Value);
                Assert.Equal("Item145_146", request.Element("Receiver").Value);
                Assert.Equal("FDE", request.Element("Algorithm").Value);
                Assert.Equal("Frankfurt Air", request.Element("Customer").Value);
                var route = request.Element("Routes").Elements().Single();
                Assert.Equal(new[] { "EDDF", "EDDM", "Destination" }, new[] { "Departure", "Destination", "Type" }.Select(n => route.Element(n).Value));
                var airports = request.Element("Airports").Elements().Select(a => (a.Element("Name").Value, double.Parse(a.Element("MinutesFromDeparture").Value), a.Element("RNP").Value)).ToList();
                Assert.Equal(new[] { "EDDF", "EDDM", "EGLL" }, airports.Select(a => a.Item1));
                Assert.Equal(0, airports[0].Item2);
                Assert.InRange(airports[1].Item2, 21, 23);
                Assert.Equal(airports[1].Item2 + 70, airports[2].Item2, 6);
                Assert.Equal(new[] { "1", "0.3", "0.5" }, airports.Select(a => a.Item3));
            }
        }

        // A receiver setting must name the algorithm exactly; without the aircraft's settings there is no request.
        [Fact]
        public void AnAlgorithmOfAnotherSpellingFails_AndNoAircraftSettingsGiveNoRequest()
        {
            using (var installed = Install())
            {
                var user = installed.Installation.User;
                var adapter = new MRaimPredictionAdapterDWI(user, RaimPredictionConverter.ConvertRaimSettings(ConfigurationHelper.GetConfiguration(user).RaimPrediction));
                Assert.Equal("Invalid value in Raim.csv", Assert.Throws<Exception>(() => adapter.GetRequestXml(user, Receiver("fde"), "SKY123", "OYKAA", null, null, null)).Message);
                Assert.Equal("", adapter.GetRequestXml(user, null, "SKY123", "OYKAA", null, null, null));
            }
        }

        // The Volpe provider is not written.
        [Fact]
        public void TheVolpeProviderIsNotAvailable()
        {
            var adapter = new MRaimPredictionAdapterVolpe(null, null);
            Assert.Throws<NotImplementedException>(() => adapter.GetRaimPrediction(null));
            Assert.Throws<NotImplementedException>(() => adapter.GetRequestXml(null, null, null, null, null, null, null));
        }
    }
}
