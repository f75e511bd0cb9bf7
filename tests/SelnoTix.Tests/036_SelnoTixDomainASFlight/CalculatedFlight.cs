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
            using (var process = new FPPSProcess(EFlightCalculationType.Main))
            {
                Assert.True(process.Launch(PPSConsole));
                try
                {
                    var guid = Guid.NewGuid();
                    FLTFile flt = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper.GetFLTFileData(flight, route, EFlightCalculationType.Main, guid);
                    string fltFile = Path.Combine(process.GetInputDataDir().Name, "Flight.flt");
                    File.WriteAllText(fltFile, new FLTFileSaver().GetFLTText(flt), Encoding.Unicode);
                    string outputDir = process.GetOutputDataDirName(guid.ToString()).Name;
                    Assert.True(process.SendPPSCommand("Action;CalculateFlight\r\nInputDataFile;" + fltFile + "\r\nOutputDataDir;" + outputDir + "\r\n"));
                    Assert.True(process.WaitForSignal(60, guid));
                    var content = new MFlightFileContentLoader().GetFlightFileContent(new SelnoTix.Utility.ASIoUtility.ASDirectory(outputDir));
                    Assert.True(new MFlightLogParser().DoParse(content.MainlogFileContent, flight, route, out var log));
                    log.MainLogContent = content;
                    return Assert.IsType<EFlightLog>(log);
                }
                finally
                {
                    process.Kill();
                }
            }
        }
    }
}
