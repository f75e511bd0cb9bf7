/*
 * Exercises MEtopsAreaManager against the EROPS alternates service at the URL StandIn.Url gives.
 * The tests cover adding, listing, renaming and deleting areas, replacing an area's airports, and
 * reading those airports both directly and through a completion event. The constructor registers
 * the service before building the manager, so every call in a test goes to that URL. Each test
 * uses an area name with a fresh GUID suffix and removes the area before it ends, so runs do not
 * see one another's areas.
 */
using System.ComponentModel;
using System.Linq;
using System.Threading;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.EtopsAreas.Mediator;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.DomainEtopsAreas
{
    /// <summary>
    /// The areas of the user's account, kept by the stand-in's EROPS alternates service.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class EtopsAreaTests
    {
        /// <summary>
        /// xUnit builds a new class instance for each test, so the registration and a fresh manager
        /// come before every test.
        /// </summary>
        private readonly MEtopsAreaManager manager;
        private readonly string area = "North Atlantic " + System.Guid.NewGuid().ToString("N");

        public EtopsAreaTests()
        {
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService(StandIn.Url("EROPSAltsSpecifierService"));
            manager = new MEtopsAreaManager(new EUser(1, new EUserName("dispatch1"), "secret3", null));
        }

        // An added area is listed and gives its airports with codes and names.
        [Fact]
        public void AddedAreaIsListedWithItsAirports()
        {
            Assert.True(manager.AddArea(area, new[] { "BIKF", "CYQX", "ZZZZ" }));
            Assert.Contains(area, manager.GetAreaNames());

            var airports = manager.GetEtopsAirports(area).ToList();
            Assert.Equal(new[] { "BIKF", "CYQX", "ZZZZ" }, airports.Select(a => a.ICAO));
            Assert.Equal("KEF", airports[0].IATA);
            Assert.Equal("Gander", airports[1].Name);
            // ZZZZ stays in the list although no airport data matches it; its Name comes back as
            // an empty string, not null.
            Assert.Equal("", airports[2].Name);
            Assert.True(manager.DeleteArea(area));
        }

        // Renamed areas keep their airports; deleting stops at the first area that fails.
        [Fact]
        public void RenameAndDelete()
        {
            Assert.True(manager.AddArea(area, new[] { "EINN" }));
            Assert.True(manager.RenameArea(area, area + " 2"));
            Assert.DoesNotContain(area, manager.GetAreaNames());
            Assert.Equal("EINN", manager.GetEtopsAirports(area + " 2").Single().ICAO);

            // The old name is gone after the rename, so renaming it again fails.
            Assert.False(manager.RenameArea(area, "x"));
            // The first delete succeeds and the second finds nothing, so the call returns false,
            // yet the first deletion stands.
            Assert.False(manager.DeleteAreas(new[] { area + " 2", area + " 2" }));
            Assert.DoesNotContain(area + " 2", manager.GetAreaNames());
        }

        // The area's airports are replaced; an unknown area or user is refused with false.
        [Fact]
        public void UpdateAirports()
        {
            Assert.True(manager.AddArea(area));
            // An area added without airports gives null here, not an empty sequence.
            Assert.Null(manager.GetEtopsAirports(area));
            Assert.True(manager.UpdateAreaAirports(area, new[] { "LPLA", "BGSF" }));
            Assert.Equal(new[] { "LPLA", "BGSF" }, manager.GetEtopsAirports(area).Select(a => a.ICAO));
            Assert.False(manager.UpdateAreaAirports(area + " none", new[] { "LPLA" }));

            // A manager for another user id and password lists none of the first account's areas.
            var stranger = new MEtopsAreaManager(new EUser(2, new EUserName("dispatch1"), "wrong", null));
            Assert.Empty(stranger.GetAreaNames());
            Assert.True(manager.DeleteArea(area));
        }

        // An area's airports read asynchronously: the event brings the same airports.
        [Fact]
        public void AsyncReadRaisesTheEvent()
        {
            Assert.True(manager.AddArea(area, new[] { "BIKF" }));
            var done = new ManualResetEventSlim();
            object result = null;
            // The event is raised on another thread, so the wait handle tells the test when Result
            // has been stored.
            manager.EtopsAreaEventCompleted += (s, e) => { result = ((RunWorkerCompletedEventArgs)e).Result; done.Set(); };
            manager.GetEtopsAirports(area, true);
            Assert.True(done.Wait(10000));
            Assert.Equal("BIKF", Assert.IsAssignableFrom<System.Collections.Generic.IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEEtopsAirport>>(result).Single().ICAO);
            Assert.True(manager.DeleteArea(area));
        }
    }
}
