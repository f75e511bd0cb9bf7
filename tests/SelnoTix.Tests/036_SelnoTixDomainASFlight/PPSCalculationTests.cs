using System;
using System.IO;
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
        public void J5_TheLaunchedProgramAnswersItsAliveCheck()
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
        public void J8_J2_J9_TheCalculatedOutputBecomesAFlightLogAndItsSequence()
        {
            using (var installed = new InstalledFlight())
            {
                var flightLog = CalculatedFlight.Calculate(installed, out string outputDir);
                Assert.Equal(350, flightLog.ATCFlightLevel.Level);
                Assert.Equal("EDDF-FFM-ANEKI-TABUM-MIQ-EDDM", flightLog.RouteKey);
                // about 166 NM along the points at 450 kt
                Assert.InRange(flightLog.FlightDestinationTime.In<SelnoTix.Utility.ASUnits.Time.Minute>(), 21, 23);

                // J9: the destination sequence file (version PPS 11, the default major version of the app setting
                // ppsConsoleMajorVersion, which the test host does not set) gets its parser by content and version
                string sequence = File.ReadAllText(Path.Combine(outputDir, "Destination.pps"));
                var parser = MFlightSequenceParserFactory.Instance.CreateParser(sequence, (SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification)flightLog.Parrent, flightLog);
                Assert.True(parser.DoParse(sequence, out var destinationSequence, PPSCalcFlightLogType.Destination));
                Assert.NotEmpty(destinationSequence.NavEvents);
            }
        }
    

        [Fact]
        public void J10_ADraftEstimateTakesTheDistanceAtCruiseSpeed()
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
    }
}
