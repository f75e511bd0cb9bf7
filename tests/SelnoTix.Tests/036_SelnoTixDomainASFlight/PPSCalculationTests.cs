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
    

        /// <summary>
        /// The FLT input of a flight EDDF FFM ANEKI TABUM MIQ EDDM at FL350 and 450 kt, its route points in FLTRoutePoint's
        /// field order, written as the calculator adapter writes it (UTF-16, into the process's input folder).
        /// </summary>
        private static string WriteFlight(FPPSProcess process, Guid uniqueId)
        {
            var points = new[] { "EDDF;50.033;8.570", "FFM;50.054;8.637", "ANEKI;49.900;8.900", "TABUM;49.500;10.200", "MIQ;48.570;11.600", "EDDM;48.354;11.786" };
            var lines = new System.Collections.Generic.List<string> { "DEP;EDDF", "DEST;EDDM", "DOF;20240301", "STD;1200", "FL;350", "FLT;SK123",
                "ATC;FFM UL975 MIQ", "FBOTRUEAIRSPEED;450", "TAXIFUEL;300", "UNIQUEID;" + uniqueId, "STARTCOMPLETEROUTEPATH;" };
            for (int i = 0; i < points.Length; i++)
            {
                string[] p = points[i].Split(';');
                lines.Add(string.Join(";", i, "W", "EE", p[0], p[1], p[2], p[0], i < 3 ? "EDGG" : "EDMM", "UL975", "0", "350"));
            }
            lines.Add("ENDCOMPLETEROUTEPATH;");
            string flt = Path.Combine(process.GetInputDataDir().Name, "Flight.flt");
            File.WriteAllText(flt, string.Join("\r\n", lines), System.Text.Encoding.Unicode);
            return flt;
        }

        [Fact]
        public void J8_J2_J9_TheCalculatedOutputBecomesAFlightLogAndItsSequence()
        {
            using (var installed = new InstalledFlight())
            using (var process = new FPPSProcess(EFlightCalculationType.Main))
            {
                Assert.True(process.Launch(CalculatedFlight.PPSConsole));
                try
                {
                    var flight = installed.Flight();
                    flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TrueAirSpeed = 450 }.CreateStateObject();
                    var guid = Guid.NewGuid();
                    string outputDir = process.GetOutputDataDirName(guid.ToString()).Name;
                    Assert.True(process.SendPPSCommand("Action;CalculateFlight\r\nInputDataFile;" + WriteFlight(process, flight.UniqueId) + "\r\nOutputDataDir;" + outputDir + "\r\n"));
                    Assert.True(process.WaitForSignal(60, guid));

                    var content = new MFlightFileContentLoader().GetFlightFileContent(new SelnoTix.Utility.ASIoUtility.ASDirectory(outputDir));
                    Assert.True(new MFlightLogParser().DoParse(content.MainlogFileContent, flight, null, out var log));
                    var flightLog = Assert.IsType<SelnoTix.Domain.ASFlight.FlightLog.EFlightLog>(log);
                    Assert.Equal(350, flightLog.ATCFlightLevel.Level);
                    Assert.Equal("EDDF-FFM-ANEKI-TABUM-MIQ-EDDM", flightLog.RouteKey);
                    // about 166 NM along the points at 450 kt
                    Assert.InRange(flightLog.FlightDestinationTime.In<SelnoTix.Utility.ASUnits.Time.Minute>(), 21, 23);

                    // J9: the destination sequence file (version PPS 11, the default major version of the app setting
                    // ppsConsoleMajorVersion, which the test host does not set) gets its parser by content and version
                    string sequence = File.ReadAllText(Path.Combine(outputDir, "Destination.pps"));
                    var parser = MFlightSequenceParserFactory.Instance.CreateParser(sequence, flight, log);
                    Assert.True(parser.DoParse(sequence, out var destinationSequence, PPSCalcFlightLogType.Destination));
                    Assert.NotEmpty(destinationSequence.NavEvents);
                }
                finally
                {
                    process.Kill();
                }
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
