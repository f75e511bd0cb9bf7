using System;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// 036 with the PPS calculation program (stubs/PPSCalculationStandIn, copied to the test host's "PPS Console" folder).
    /// </summary>
    [Collection(Installation.Collection)]
    public class PPSCalculationTests
    {

        [Fact]
        public void TheLaunchedProgramAnswersItsAliveCheck()
        {
            using (var installed = new InstalledFlight())
            using (var process = new FPPSProcess(EFlightCalculationType.Main))
            {
                Assert.True(process.Launch(CalculatedFlight.PPSConsole));
                try
                {
                    Assert.True(process.IsPPSAlive(20));
                    Assert.True(File.Exists(process.GetPPSIniFileName().Name));
                }
                finally
                {
                    process.Kill();
                }
                Assert.True(process.WaitForExit(10000));
            }
        }
    

        [Fact]
        public void TheCalculatedOutputBecomesAFlightLogAndItsSequence()
        {
            using (var installed = new InstalledFlight())
            {
                var flightLog = CalculatedFlight.Calculate(installed, out string outputDir);
                Assert.Equal(350, flightLog.ATCFlightLevel.Level);
                Assert.Equal("EDDF-FFM-ANEKI-TABUM-MIQ-EDDM", flightLog.RouteKey);
                // the main log's lines end in CR LF, as the calculation writes them, on any system
                Assert.Equal("EDDF", flightLog.MainLogContent.MainLog.DEP);
                // about 166 NM along the points at 450 kt
                Assert.InRange(flightLog.FlightDestinationTime.In<SelnoTix.Utility.ASUnits.Time.Minute>(), 21, 23);

                // The destination sequence file (version PPS 11, the default major version of the app setting
                // ppsConsoleMajorVersion, which the test host does not set) gets its parser by content and version, and
                // the flight log takes its sequence: nav events, the landing state and the flight path along the points
                Assert.NotEmpty(flightLog.NavEvents);
                Assert.True(flightLog.IsLandingStateDefined);
                Assert.Equal(6, flightLog.Route.FlightPath.Count);
            }
        }
    

        // A flight log built from a calculated sequence and trip alone, without a flight or route, keeps the sequence
        [Fact]
        public void AFlightLogBuiltFromASequenceWithoutAFlightKeepsItsEvents()
        {
            using (var installed = new InstalledFlight())
            {
                var flightLog = CalculatedFlight.Calculate(installed);
                var sequence = (SelnoTix.Domain.ASFlight.EBasicFlightSequence)flightLog.GetFlightSequence();
                var copy = new SelnoTix.Domain.ASFlight.FlightLog.EFlightLog((SelnoTix.Domain.Aircraft.EAircraftState)flightLog.AircraftRampState, flightLog.DepartureTime, sequence, flightLog.TripPackage);
                Assert.Same(sequence, copy.GetFlightSequence());
                Assert.Equal(flightLog.NavEvents.Count(), copy.NavEvents.Count());
                Assert.Null(copy.Route);
            }
        }

        // The PDF flight log of a calculated flight is the printed log of its main log (the log's PDF specification)
        [Fact]
        public void ThePDFFlightLogOfACalculatedFlightPrintsItsMainLog()
        {
            using (var installed = new InstalledFlight())
            {
                var flightLog = CalculatedFlight.Calculate(installed);
                var flight = (SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification)flightLog.Parrent;
                string pdf = new MFlightDocumentManager(installed.Installation.User).GeneratePDFFlightLog(flightLog, flight);
                Assert.Contains("FLIGHT LOG SKY123 EDDF-EDDM", PdfUtilitiesTests.PdfUtilitiesTests.PdfText(pdf));
                File.Delete(pdf);
            }
        }

        // The single-engine glide ranges of a calculated flight: the adequate airports within glide range of the
        // route, from the flight log's nav events
        [Fact]
        public void TheSingleEngineOpsOfACalculatedFlightFindTheAirportsInGlideRange()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                flight.FlightRoute = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                var log = CalculatedFlight.Calculate(flight, flight.FlightRoute);
                var aircraft = (SelnoTix.Domain.Aircraft.EAircraft)flight.Aircraft;
                aircraft.ShouldPrintSingleEngineOpsReport = true;
                aircraft.SingleEngineOpsGlideRatio = 15;
                flight.UserDefinedAdequateAirportList = new[] { installed.Airport("EDDM"), installed.Airport("EGLL") };

                var calculator = MSingleEngineOpsCalculator.Instance(flight, log);
                Assert.Equal("", calculator.Calculate());
                // the departure and EDDM; EGLL is out of range
                Assert.Equal(new[] { "EDDF", "EDDM" }, flight.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Select(a => a.Airport.Identifier).OrderBy(i => i));
                Assert.Contains("Generating nav events from the flight sequence", calculator.GetCalculationLog());
            }
        }

        [Fact]
        public void ADraftEstimateTakesTheDistanceAtCruiseSpeed()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TrueAirSpeed = 450 }.CreateStateObject();
                var log = new PPSDraftFlightCalculatorAdapter().CalculateDraftFlightLog(flight, null, EFlightCalculationType.Main);
                var draft = Assert.IsType<SelnoTix.Domain.ASFlight.FlightLog.EDraftFlightLog>(log);
                // EDDF-EDDM, about 162 NM great circle, at 450 kt
                Assert.Equal(22, draft.FlightDestinationTime.In<SelnoTix.Utility.ASUnits.Time.Minute>(), 0);
            }
        }

        // The landing mass is the mass at landing, not at on-block after the taxi-in
        [Fact]
        public void TheLandingMassOfACalculatedFlightIsNotItsOnBlockMass()
        {
            using (var installed = new InstalledFlight())
            {
                var flightLog = CalculatedFlight.Calculate(installed);
                Assert.NotEqual(flightLog.AircraftOnBlockMass.In<SelnoTix.Utility.ASUnits.ASMass.Pound>(), flightLog.AircraftLandingMass.In<SelnoTix.Utility.ASUnits.ASMass.Pound>());
            }
        }
    }
}
