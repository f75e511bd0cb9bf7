using System;
using System.IO;
using System.Linq;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.ControllerFlightDataController
{
    [Collection(Installation.Collection)]
    public class FlightDataControllerTests
    {
        [Fact]
        public void J1_ANewControllerLoadsItsDataAndStartsIdle()
        {
            using (var installed = new InstalledFlight())
            using (var controller = new CFlightDataController(installed.Installation.User, "8.0", false))
            {
                Assert.True(controller.dataAccess());
                Assert.IsType<FlightDataControllerIdleState>(controller.State);
                Assert.Contains(controller.AircraftList, a => a.Name == "B737");
            }
        }
    }
}
