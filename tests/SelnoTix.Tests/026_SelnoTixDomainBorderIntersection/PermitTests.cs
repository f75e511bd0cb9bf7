using System;
using System.IO;
using System.Linq;
using System.Threading;
using SelnoTix.Domain.ASFlight.Entity.FlightATCItem18;
using SelnoTix.Domain.BorderIntersection.Extensions;
using SelnoTix.Domain.BorderIntersection.Managers.PermitManager;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainBorderIntersection
{
    /// <summary>
    /// The account's overflight permits (permit.csv in the account's folder) and how they match a flight.
    /// </summary>
    [Collection(Installation.Collection)]
    public class PermitTests
    {
        private const string Header = "STS;TOA;FLTNR;FROM;TO;WEEKDAYS;DEPCOUNTRY;COUNTRY;DESTCOUNTRY;ENTRY;ATCROUTE;EXIT;PERMIT";

        // The rows become permits (lists upper-cased and split at spaces, the end date to the end of its day), a
        // missing file fails the adapter, and a change of the file reloads them.
        [Fact]
        public void PermitFileRowsBecomePermitsAndReloadOnChange()
        {
            using (var installation = new Installation())
            {
                string file = Path.Combine(installation.AccountPath, "permit.csv");
                Assert.Contains("permit.csv not found", Assert.Throws<Exception>(() => new BorderIntersectionPermitsCSVAdapter(installation.AccountPath, installation.User)).Message);
                File.WriteAllLines(file, new[] { Header, "hosp medevac;a320 b738;;20240301;20240331;15;DE;AT;SK;SBG;UL856;NATEX;AT-123" });

                var adapter = new BorderIntersectionPermitsCSVAdapter(installation.AccountPath, installation.User);
                var permit = Assert.Single(adapter.GetPermits());
                Assert.Equal(new[] { "HOSP", "MEDEVAC" }, permit.STS);
                Assert.Equal(new[] { "A320", "B738" }, permit.AirCraftTypes.Select(t => t.ICAOId));
                Assert.Empty(permit.FltNumbers);
                Assert.Equal((new DateTime(2024, 3, 1), new DateTime(2024, 3, 31, 23, 59, 59)), (permit.DepartureFromDateTime, permit.DepartureToDateTime));
                Assert.Equal("Monday Friday", string.Join(" ", permit.Weekdays));
                Assert.Equal(("DE", "AT", "SK"), (permit.DepartureCountryCode.Code, permit.CountryCode.Code, permit.DestinationCountryCode.Code));
                Assert.Equal(("SBG", "UL856", "NATEX", "AT-123"), (permit.EntryPoint, permit.ATCRoute, permit.ExitPoint, permit.Permit));

                var changed = new ManualResetEventSlim();
                adapter.DataChanged += (s, e) => changed.Set();
                File.AppendAllText(file, ";;;;;;;SK;;;;;SK-9" + Environment.NewLine);
                Assert.True(changed.Wait(TimeSpan.FromSeconds(10)));
                Assert.Equal(new[] { "AT-123", "SK-9" }, adapter.GetPermits().Select(p => p.Permit));
            }
        }

        // The integrity check of the start compares the account's permit.csv with its column definition (permit.csc).
        [Fact]
        public void IntegrityCheckComparesThePermitFileWithItsDefinition()
        {
            using (var installation = new Installation())
            {
                string configuration = Directory.CreateDirectory(Path.Combine(installation.SharedPath, "Configuration")).FullName;
                File.WriteAllText(Path.Combine(configuration, "permit.csc"), Header + Environment.NewLine);
                Assert.Throws<PelroVoException>(() => BorderIntersectionPermitsCSVAdapter.IntegrityCheck(installation.SharedPath, configuration, installation.Account));

                File.WriteAllLines(Path.Combine(installation.AccountPath, "permit.csv"), new[] { Header, ";;;;;;;AT;;;;;AT-1" });
                BorderIntersectionPermitsCSVAdapter.IntegrityCheck(installation.SharedPath, configuration, installation.Account);
                File.WriteAllLines(Path.Combine(installation.AccountPath, "permit.csv"), new[] { "STS;TOA", ";;;;;;;AT;;;;;AT-1" });
                Assert.Throws<PelroVoException>(() => BorderIntersectionPermitsCSVAdapter.IntegrityCheck(installation.SharedPath, configuration, installation.Account));
            }
        }

        // The user's permits manager gives the permits whose every criterion fits the flight (an empty criterion
        // always fits): aircraft type, STS of item 18, departure dates and weekday; the static STS list comes from
        // the XML file the program's setting names.
        [Fact]
        public void PermitsForAFlightAreThoseWhoseCriteriaAllFit()
        {
            using (var installed = new InstalledFlight())
            {
                installed.WriteAccountFile("permit.csv", Header,
                    ";;;;;;;AT;;;;;ANY", ";b738;;;;;;AT;;;;;TYPE", ";a320;;;;;;AT;;;;;OTHERTYPE",
                    "hosp;;;;;;;AT;;;;;STS", "hosp sar;;;;;;;AT;;;;;TWOSTS",
                    ";;;20240301;20240301;5;;AT;;;;;DAY", ";;;20240302;;;;AT;;;;;LATER", ";;;;20240229;;;AT;;;;;EARLIER", ";;;;;2;;AT;;;;;TUESDAY");
                string sts = Path.Combine(installed.AccountPath, "stsList.xml");
                File.WriteAllText(sts, "<stsList><add>HOSP</add><add>SAR</add></stsList>");
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.ATCOtherInfoItem18 = new EFlightATCItem18();
                flight.ATCOtherInfoItem18.Append("STS/HOSP");

                var manager = new BorderIntersectionPermitsManager(installed.Installation.User, sts);
                Assert.Equal(new[] { "ANY", "TYPE", "STS", "DAY" }, manager.GetPermitsFor(flight).Select(p => p.Permit));
                Assert.Equal(9, manager.GetAllPermits().Count());
                Assert.Equal(new[] { "HOSP", "SAR" }, manager.GetStaticSTSList());
            }
        }

        // Each manager reads the permits of its own user's account.
        [Fact]
        public void EachManagerReadsItsOwnAccountsPermits()
        {
            foreach (string permit in new[] { "FIRST", "SECOND" })
            {
                using (var installation = new Installation())
                {
                    File.WriteAllLines(Path.Combine(installation.AccountPath, "permit.csv"), new[] { Header, ";;;;;;;AT;;;;;" + permit });
                    Assert.Equal(permit, new BorderIntersectionPermitsManager(installation.User).GetAllPermits().Single().Permit);
                }
            }
        }

        // The values of an item 18 key, split at spaces; no item gives none.
        [Fact]
        public void Item18ValuesOfAKeyAreSplitAtSpaces()
        {
            var item18 = new EFlightATCItem18();
            item18.Append("STS/HOSP MEDEVAC RMK/PERMIT AT-123");
            Assert.Equal(new[] { "HOSP", "MEDEVAC" }, item18.GetSTSValues());
            Assert.Equal(new[] { "PERMIT", "AT-123" }, item18.GetValuesForKey("RMK"));
            Assert.Empty(item18.GetValuesForKey("DOF"));
            Assert.Empty(((EFlightATCItem18)null).GetSTSValues());
        }
    }
}
