using System;
using System.IO;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Tests.DomainASFlight;
using Xunit;

namespace SelnoTix.Tests.RaimPrediction
{
    /// <summary>
    /// The flight EDDF-EDDM of <see cref="InstalledFlight"/> calculated by the PPS calculation program
    /// (stubs/PPSCalculationStandIn in the test host's "PPS Console" folder), its output parsed as
    /// 036's PPSFlightCalculatorAdapter does; the aircraft flies 450 kt and has climb, cruise and descent profiles.
    /// </summary>
    internal static class CalculatedFlight
    {
        public static EFlightLog Calculate(InstalledFlight installed)
        {
            var flight = installed.Flight();
            flight.ATCCallsign = "SKY123";
            var aircraft = new EFBOAircraft { Name = "FBO450", TailNumber = "OYKAA", TrueAirSpeed = 450 };
            ((EAircraftType)aircraft.Type).ClimbProfileList.Add(new EAircraftClimbProfile { Name = "CLB250", IsDefault = true });
            ((EAircraftType)aircraft.Type).DescendProfileList.Add(new EAircraftDescendProfile { Name = "DES280", IsDefault = true });
            flight.AircraftState = aircraft.CreateStateObject();
            string console = Path.Combine(Path.GetDirectoryName(typeof(CalculatedFlight).Assembly.Location), "PPS Console");
            using (var process = new FPPSProcess(EFlightCalculationType.Main))
            {
                Assert.True(process.Launch(console));
                try
                {
                    var guid = Guid.NewGuid();
                    string outputDir = process.GetOutputDataDirName(guid.ToString()).Name;
                    Assert.True(process.SendPPSCommand("Action;CalculateFlight\r\nInputDataFile;" + WriteFlight(process, flight.UniqueId) + "\r\nOutputDataDir;" + outputDir + "\r\n"));
                    Assert.True(process.WaitForSignal(60, guid));
                    var content = new MFlightFileContentLoader().GetFlightFileContent(new SelnoTix.Utility.ASIoUtility.ASDirectory(outputDir));
                    Assert.True(new MFlightLogParser().DoParse(content.MainlogFileContent, flight, null, out var log));
                    log.MainLogContent = content;
                    return (EFlightLog)log;
                }
                finally
                {
                    process.Kill();
                }
            }
        }

        /// <summary>The FLT input (UTF-16) of EDDF FFM ANEKI TABUM MIQ EDDM at FL350.</summary>
        private static string WriteFlight(FPPSProcess process, Guid uniqueId)
        {
            var points = new[] { "EDDF;50.033;8.570", "FFM;50.054;8.637", "ANEKI;49.900;8.900", "TABUM;49.500;10.200", "MIQ;48.570;11.600", "EDDM;48.354;11.786" };
            var lines = new System.Collections.Generic.List<string> { "DEP;EDDF", "DEST;EDDM", "DOF;20240301", "STD;1200", "FL;350", "FLT;SKY123",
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
    }
}
