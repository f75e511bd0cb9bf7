using System;
using System.IO;
using System.Text;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASRoute;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// A flight calculated by the PPS calculation stand-in as 036's PPSFlightCalculatorAdapter calculates it (the FLT
    /// input of PPSEXECalculationDataHelper, the program's file signals, the main log parsed with the route). The
    /// adapter starts the program from the installation's "PPS Console" folder beside the running program, which
    /// the test host is not, and signals by named semaphores, which Mono keeps inside one process: so the program
    /// is started here from the test project's "PPS Console" copy and spoken to by files.
    /// </summary>
    internal static class CalculatedFlight
    {
        public static string PPSConsole => Path.Combine(Path.GetDirectoryName(typeof(CalculatedFlight).Assembly.Location), "PPS Console");

        /// <summary>A flight EDDF-EDDM at FL350 of the FBO aircraft OY-FBO at 450 kt, flight SK123, scheduled.</summary>
        public static EFlightSpecification Flight(InstalledFlight installed)
        {
            var flight = installed.Flight();
            flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TailNumber = "OY-FBO", TrueAirSpeed = 450 }.CreateStateObject();
            flight.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection);
            // the specification starts with type IFR_FLIGHT, which an ATC flight plan can't name: the user picks one
            flight.ATCTypeOfFlight = new SelnoTix.Domain.Aircraft.EATCTypeOfFlight("S");
            flight.FLTNumber = "SK123";
            return flight;
        }

        public static EFlightLog Calculate(EFlightSpecification flight, EFlightRoute route)
        {
            return Run(flight, route, out _, (process, guid) =>
            {
                FLTFile flt = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper.GetFLTFileData(flight, route, EFlightCalculationType.Main, guid);
                string fltFile = Path.Combine(process.GetInputDataDir().Name, "Flight.flt");
                File.WriteAllText(fltFile, new FLTFileSaver().GetFLTText(flt), Encoding.Unicode);
                return fltFile;
            });
        }

        /// <summary>
        /// The flight EDDF FFM UL975 MIQ EDDM (FL350, SKY123) of the FBO aircraft OYKAA at 450 kt with climb and descent
        /// profiles, from an FLT input written out by hand, parsed without a route.
        /// </summary>
        public static EFlightLog Calculate(InstalledFlight installed) => Calculate(installed, out _);

        /// <summary>The same, with the folder that holds the program's output files.</summary>
        public static EFlightLog Calculate(InstalledFlight installed, out string outputDir)
        {
            var flight = installed.Flight();
            flight.ATCCallsign = "SKY123";
            var aircraft = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TailNumber = "OYKAA", TrueAirSpeed = 450 };
            var type = (SelnoTix.Domain.Aircraft.EAircraftType)aircraft.Type;
            type.ClimbProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftClimbProfile { Name = "CLB250", IsDefault = true });
            type.DescendProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftDescendProfile { Name = "DES280", IsDefault = true });
            flight.AircraftState = aircraft.CreateStateObject();
            return Run(flight, null, out outputDir, (process, guid) => WriteFlight(process, flight.UniqueId));
        }

        private static EFlightLog Run(EFlightSpecification flight, EFlightRoute route, out string outputDir, Func<FPPSProcess, Guid, string> writeInput)
        {
            using (var process = new FPPSProcess(EFlightCalculationType.Main))
            {
                Assert.True(process.Launch(PPSConsole));
                try
                {
                    var guid = Guid.NewGuid();
                    string fltFile = writeInput(process, guid);
                    outputDir = process.GetOutputDataDirName(guid.ToString()).Name;
                    Assert.True(process.SendPPSCommand("Action;CalculateFlight\r\nInputDataFile;" + fltFile + "\r\nOutputDataDir;" + outputDir + "\r\n"));
                    Assert.True(process.WaitForSignal(60, guid));
                    return Assert.IsType<EFlightLog>(PPSFlightCalculatorAdapter.ReadFlightLog(flight, route, new SelnoTix.Utility.ASIoUtility.ASDirectory(outputDir)));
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
            File.WriteAllText(flt, string.Join("\r\n", lines), Encoding.Unicode);
            return flt;
        }
    }
}
