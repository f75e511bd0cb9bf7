/*
 * Checks the flight planning system's named-pipe IPC: the singleton hoster's binding and endpoint
 * address, the handler that turns incoming calls into the hoster's events, the client side, and
 * the open-from-file notification. The events live on FlightPlanningSystemIPCHoster.Instance,
 * which the tests share. For that reason each test that subscribes removes its handlers again, so
 * later tests do not receive its calls.
 */
using System;
using System.ServiceModel;
using SelnoTix.FlightPlanningSystem.IPC;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using Xunit;

namespace SelnoTix.Tests.IPC
{
    public class IpcTests
    {
        // As 113's MainViewModel opens it at start.
        [Fact]
        public void HostOpensTheNamedPipeEndpointWithoutSecurity()
        {
            // The cast fails the test unless the binding is a NetNamedPipeBinding.
            var binding = (NetNamedPipeBinding)FlightPlanningSystemIPCHoster.Instance.CreateBinding();

            Assert.Equal("net.pipe", binding.Scheme);
            Assert.Equal(NetNamedPipeSecurityMode.None, binding.Security.Mode);
            Assert.Equal("net.pipe://localhost/PPS8IPCEndPoint", FlightPlanningSystemIPCHoster.EndpointAddress);
            // Open is checked only for not throwing.
            FlightPlanningSystemIPCHoster.Instance.Open();
        }

        // The handler that the service host creates for each call raises the hoster's events.
        [Fact]
        public void CallsReachingTheHostRaiseTheApplicationsEvents()
        {
            FPLListItem edited = null;
            string route = null, aircraft = null, draft = null;
            FlightPlanningSystemIPCHoster.EditFlightEventHandler onEdit = (item, newRoute, acft) => { edited = item; route = newRoute; aircraft = acft; };
            FlightPlanningSystemIPCHoster.OpenDraftFlightEventHandler onOpen = path => draft = path;
            FlightPlanningSystemIPCHoster.Instance.EditFlightRequestRecieved += onEdit;
            FlightPlanningSystemIPCHoster.Instance.OpenDraftFlightRequestRecieved += onOpen;
            try
            {
                var item = new FPLListItem { ATCDep = "EKCH", ATCDest = "ENGM", FLTNumber = "ABC12", ATCDOF = new DateTime(2026, 4, 2) };
                // The handler is built with no hoster passed in, as the service host would build
                // it, and still raises the events on the singleton.
                var handler = new FlightPlanningIPCHandler();
                handler.EditFlightWithNewRoute(item, "DCT NOA", "B738");
                handler.OpenDraftFlightFromFile("/flights/abc12.dft");

                Assert.Same(item, edited);
                Assert.Equal("DCT NOA", route);
                Assert.Equal("B738", aircraft);
                Assert.Equal("/flights/abc12.dft", draft);
            }
            finally
            {
                // Removing the handlers in finally keeps a failed assertion from leaving them
                // attached for other tests.
                FlightPlanningSystemIPCHoster.Instance.EditFlightRequestRecieved -= onEdit;
                FlightPlanningSystemIPCHoster.Instance.OpenDraftFlightRequestRecieved -= onOpen;
            }
            // Nobody subscribed: the request is dropped.
            new FlightPlanningIPCHandler().OpenDraftFlightFromFile("/flights/dropped.dft");
        }

        // The client takes the hoster's named-pipe binding; Mono's WCF has no client channel
        // for it (README), so the call stops at the channel.
        [Fact]
        public void ClientStopsAtMonosMissingNamedPipeChannel()
        {
            var error = Assert.Throws<InvalidOperationException>(() => new PPS8IPCClient().OpenDraftFlightFromFile("/flights/abc12.dft"));
            Assert.Contains("IDuplexSessionChannel", error.Message);
        }

        [Fact]
        public void OpenFromFileNotificationCarriesOnlyTheSender()
        {
            object sender = null;
            EventHandler onOpen = (s, e) => sender = s;
            FlightPlanningSystemIPCHoster.Instance.OpenFlightFromFileRecieved += onOpen;
            // The handler receives only the sender; the test checks that the sender is the hoster
            // itself.
            FlightPlanningSystemIPCHoster.Instance.RaiseOpenFlightFromFileRecieved("/flights/abc12.dft");
            FlightPlanningSystemIPCHoster.Instance.OpenFlightFromFileRecieved -= onOpen;

            Assert.Same(FlightPlanningSystemIPCHoster.Instance, sender);
            // With no handler attached, raising the event must not throw.
            FlightPlanningSystemIPCHoster.Instance.RaiseOpenFlightFromFileRecieved("/flights/none.dft");
        }
    }
}
