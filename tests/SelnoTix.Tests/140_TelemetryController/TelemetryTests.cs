/*
 * Checks that the static TelemetryController.Telemetry sends tracked events and time sequences
 * through the ITelemetryServiceFactory registered in the static WebServiceFactoryContainer. Each
 * test reads the telemetry record that StandIn.Records returns after a Flush. Before tracking,
 * each test either registers a fresh factory at a StandIn URL or swaps in an empty container, so
 * the collection attribute keeps these tests from running alongside others that use the same
 * container. Names and ids carry new Guids so that lines from other tests in the same record
 * cannot satisfy or break an assertion.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using SelnoTix.Tests.ASWebServices;
using Unity;
using Xunit;

namespace SelnoTix.Tests.Telemetry
{
    [Collection("WebServiceFactories")]
    public class TelemetryTests
    {
        // As the shell registers it at start-up (113 App: TelemetryServiceKey).
        private static ITelemetryServiceFactory Register()
        {
            // StandIn.Url starts the back-end process on first use, so the factory always points
            // at this run's own port.
            var factory = new TelemetryServiceFactory(StandIn.Url("TelemetryService"));
            WebServiceFactoryContainer.WebServiceFactories.RegisterInstance<ITelemetryServiceFactory>(factory);
            return factory;
        }

        [Fact]
        public void TrackedEventReachesTheService()
        {
            string name = "Opened " + Guid.NewGuid();
            Register();

            TelemetryController.Telemetry.Track(null, name, new Dictionary<string, string> { { "Module", "FlightList" } });
            // Flush is called before the record is read so that the tracked event has been sent to
            // the service by then.
            WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>().GetTelemetryService().Flush();

            // The whole line is matched, so any change in how an event's empty fields, name or
            // properties are recorded fails this test.
            Assert.Contains(StandIn.Records("telemetry"), l => l == "event;;;" + name + ";Module=FlightList");
        }

        [Fact]
        public void TimeSequenceIsStartedTickedAndStopped()
        {
            var id = Guid.NewGuid();
            var factory = Register();

            TelemetryController.Telemetry.StartTimeSequence(id, "Startup", null);
            TelemetryController.Telemetry.TrackTimeSequence(id, "Begin", null, new DateTime(2026, 5, 1, 8, 0, 0, DateTimeKind.Utc));
            TelemetryController.Telemetry.StopTimeSequence(id);
            factory.GetTelemetryService().Flush();

            // Only lines containing this test's id are kept, and the first ';'-separated field of
            // each must come in start, tick, stop order.
            Assert.Equal(new[] { "sequence-start", "sequence-tick", "sequence-stop" },
                         StandIn.Records("telemetry").Where(l => l.Contains(id.ToString())).Select(l => l.Split(';')[0]));
        }

        [Fact]
        public void WithoutARegisteredServiceTrackingDoesNothing()
        {
            string name = "Unsent " + Guid.NewGuid();
            // A fresh, empty UnityContainer replaces the shared one, so no
            // ITelemetryServiceFactory can be resolved; Track must then return without throwing
            // and record nothing.
            WebServiceFactoryContainer.WebServiceFactories = new UnityContainer();

            TelemetryController.Telemetry.Track(null, name);

            Assert.DoesNotContain(StandIn.Records("telemetry"), l => l.Contains(name));
        }

        [Fact]
        public void TrackingNeverThrowsAndFlushReportsWhatTheServiceRefused()
        {
            var factory = Register();

            TelemetryController.Telemetry.TrackTimeSequence(Guid.NewGuid(), "Tick", null, DateTime.UtcNow);

            // TrackTimeSequence must accept a tick for a sequence that was never started; the
            // refusal surfaces only from the first Flush, and the second Flush, with nothing new
            // tracked, must not throw.
            Assert.ThrowsAny<System.ServiceModel.CommunicationException>(() => factory.GetTelemetryService().Flush());
            factory.GetTelemetryService().Flush();
        }
    }
}
