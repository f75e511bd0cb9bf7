/*
 * Writes FLT files into the flight directory of a temporary user profile and checks the
 * repositories MFlightManager returns for the default, current-user and sequenced locations.
 * XDG_DATA_HOME points the profile at a new temporary folder for the length of the test. The
 * finally block sets the variable back and deletes the folder, so later tests in the collection
 * see the earlier value.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.Flight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// The dispatched flights of a location as MFlightManager hands them out.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightRepositoryTests
    {
        [Fact]
        public void ALocationGivesTheFlightsStoredAtItsAddress_ASequenceAComposite()
        {
            // The earlier value, which may be null, is kept so the finally block can restore it.
            string localData = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
            // the flights' directory is in the user's local profile: kept in a temporary folder here
            string profile = Path.Combine(Path.GetTempPath(), "p036-" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", profile);
            try
            {
                using (var installed = new InstalledFlight())
                {
                    // the aircraft B737 gets configuration 1, the FBO aircraft's structure; no standard configurations
                    var configuration = ((SelnoTix.Domain.Aircraft.EAircraftType)new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft().Type).ConfigurationList.Single();
                    // Id 1 matches the ACFTCONFIG;1 line of the flight file written below.
                    configuration.Id = 1;
                    ((SelnoTix.Domain.Aircraft.EAircraftType)installed.Aircraft().Type).ConfigurationList.Add(configuration);
                    installed.WriteAccountFile("callsign.csv", "FLTNO;CALLSIGN;DAYS;FROM;TO;ADEP;COMMENT");
                    // Both account files hold only their header rows.
                    installed.WriteAccountFile("acconfig.csv", "TYPE;FLT;ADEP;ADES;DAYS;FROM;TO;CONFIG;PAX;CARGO;ROUTE;PAYLOAD;TEXT;MTOM;MLM;PROFILE;TAILS");

                    var id = Guid.NewGuid();
                    // The cast throws if the default location resolves to any address other than a
                    // local directory.
                    var address = (MLocalDirectoryAddress)FlightDirectoryLocator.Instance.ResolveLocation(MDefaultFlightLocation.Instance);
                    Directory.CreateDirectory(address.Path);
                    // The file name and the UNIQUEID line carry the same Guid, which the flight
                    // read back must have.
                    File.WriteAllText(Path.Combine(address.Path, id + ".flt"), string.Join("\r\n", "UNIQUEID;" + id,
                        "DEP;EDDF", "DEST;EDDM", "DOF;20240301", "STD;1200", "ACFT;B737", "ACFTCONFIG;1", "CRUISEPROFILE;2", "FLT;SK123"));
                    // a flight whose departure the NAV data doesn't know is left out
                    File.WriteAllText(Path.Combine(address.Path, "unknown.flt"), "DEP;ZZZZ\r\nDEST;EDDM\r\nDOF;20240301\r\nSTD;1200\r\nACFT;B737");

                    IMFlightRepository repository = MFlightManager.Instance.GetFlightRepository();
                    Assert.IsType<MFlightRepository>(repository);
                    // Single also shows that unknown.flt gave no flight.
                    var flight = Assert.Single(repository.GetAllData());
                    Assert.Equal(id, flight.UniqueId);
                    Assert.Equal("EDDM", flight.DestinationAirport.Identifier);
                    // The current-user location returns the very same repository instance.
                    Assert.Same(repository, MFlightManager.Instance.GetFlightRepository(new MCurrentUserLocation()));

                    var sequence = new MSequencedLocation();
                    Assert.True(sequence.Add(new MCurrentUserLocation()));
                    // A sequence of locations gives a composite repository, and its lookup by id
                    // returns the same flight object as the plain repository.
                    var composite = Assert.IsType<MCompositeFlightRepository>(MFlightManager.Instance.GetFlightRepository(sequence));
                    Assert.Same(flight, composite.GetData(id));
                }
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", localData);
                if (Directory.Exists(profile))
                    Directory.Delete(profile, true);
            }
        }
    }
}
