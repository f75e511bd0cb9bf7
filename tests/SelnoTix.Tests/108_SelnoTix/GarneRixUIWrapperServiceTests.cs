using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using SelnoTix.AlneRen;
using SelnoTix.GarneRixUIWrapperService;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.UIWrapperService.DataContracts;
using SelnoTix.UIWrapperService.Translators;
using Xunit;

namespace SelnoTix.Tests.GarneRixUIWrapperService
{
    /// <summary>
    /// The GarneRix UI wrapper service: CallUIService against the runway-analysis stand-in, with the
    /// GarneRix UI (ValneMex AdInterface) in-process.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class GarneRixUIWrapperServiceTests
    {
        private static WrapperRunner s_Runner;

        /// <summary>
        /// The service as its host runs it: in an application domain whose configuration holds the
        /// settings of its app.config, pointing at this run's stand-in.
        /// </summary>
        private static WrapperRunner Runner()
        {
            if (s_Runner == null)
            {
                // the GarneRix UI is a Windows Forms program: without DISPLAY it gets an Xvfb of its own,
                // which a watcher stops once the test process has ended
                if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
                {
                    int self = Process.GetCurrentProcess().Id, number = 500 + self % 400;
                    Process.Start(new ProcessStartInfo("sh", "-c \"Xvfb :" + number + " -nolisten tcp & x=$!; while kill -0 " + self + " 2>/dev/null; do sleep 1; done; kill $x\"") { UseShellExecute = false });
                    Thread.Sleep(1500);
                    Environment.SetEnvironmentVariable("DISPLAY", ":" + number);
                }
                string bin = Path.GetDirectoryName(typeof(WrapperRunner).Assembly.Location);
                string config = Path.Combine(bin, "GarneRixUIWrapper.config");
                File.WriteAllText(config, "<configuration><appSettings><add key=\"NumberOfTryOnCommunicationException\" value=\"3\"/>" +
                    "<add key=\"RunwayAnalysisGarneRixServiceeEndpointAddress\" value=\"" + StandIn.Url("RunwayAnalysisGarneRixService") + "\"/></appSettings></configuration>");
                var setup = new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = config };
                var domain = AppDomain.CreateDomain("GarneRixUIWrapper", null, setup);
                s_Runner = (WrapperRunner)domain.CreateInstanceAndUnwrap(typeof(WrapperRunner).Assembly.FullName, typeof(WrapperRunner).FullName);
            }
            return s_Runner;
        }

        private static bool WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 100 && !condition(); i++)
                Thread.Sleep(100);
            return condition();
        }

        // The analysis is opened on the server, the translated request (AllaNorUIIn) opens
        // the GarneRix UI in-process on the flight's airports; its user calculates takeoff and landing
        // and is done, and the UI's reply (AllaNorUIOut) becomes the airport results stored on the
        // server (the engine stand-in gives the B748's structural limits); request and reply are logged.
        [Fact]
        public void OpenUiShowsTheFlightAndStoresTheResultsOfTheUi()
        {
            var flight = Guid.NewGuid();

            var response = Runner().Open(flight, true);

            Assert.True(response[0] == "True", response[1]);
            Assert.Contains(StandIn.Records("rwa-analyses"), r => r.EndsWith(flight.ToString()));
            Assert.Contains(StandIn.Records("rwa-results"), r => r.StartsWith(flight + ";EDDF;") && r.EndsWith(";987000;Pound"));
            Assert.Contains(StandIn.Records("rwa-results"), r => r.StartsWith(flight + ";KJFK;") && r.EndsWith(";688000;Pound"));
            Assert.True(WaitFor(() => StandIn.Records("rwa-log").Count(r => r.StartsWith(flight + ";DLH;ReqResp")) == 2));
            var sent = StandIn.Records("rwa-log").First(r => r.StartsWith(flight + ";DLH;ReqResp") && r.Contains("AllaNorUIIn"));
            Assert.Contains("<ApCodeOrigin>EDDF</ApCodeOrigin>", sent);
            Assert.Contains(StandIn.Records("rwa-log"), r => r.StartsWith(flight + ";DLH;ReqResp") && r.Contains("<AllaNorUIOut"));
        }

        // Error path: a request without user is refused before the server is asked.
        [Fact]
        public void RequestWithoutUserIsRefused()
        {
            var flight = Guid.NewGuid();
            var response = Runner().Open(flight, false);

            Assert.Equal("False", response[0]);
            Assert.Equal("User information is missing.", response[1]);
            Assert.DoesNotContain(StandIn.Records("rwa-analyses"), r => r.EndsWith(flight.ToString()));
        }

        [Fact]
        public void ServiceAnswersAlive()
        {
            Assert.True(Runner().Alive());
        }

        // The UI's takeoff result becomes a departure airport result, its weight in the unit
        // that the result's units name (KG), its QNH in hectopascal.
        [Fact]
        public void TakeoffResultOfTheUiBecomesTheDepartureResult()
        {
            var output = new AllaNorUIOut
            {
                Takeoff = new TakeoffResponseType
                {
                    ApCode = "EDDF", Runway = "25C", Flap = "5", LimitCode = "S", MRTW = 396000, SolutionID = "17", QNH = "1013",
                    Units = new[] { new UnitsTypeUnit { Type = UnitsTypeUnitType.Weight, Value = "KG" } },
                    SwitchMsgs = new[] { "Flaps 5 used. ", "Wet runway." }
                }
            };

            var response = TranslateOpenUI.TranslateResponse(output);

            Assert.True(response.IsValid);
            var departure = response.CalculationResult.AirportList.Single();
            Assert.Equal(KindOfAirport.Dep, departure.Kind);
            Assert.Equal(WeightUnit.Kilogram, departure.MaxWeight.Unit);
            Assert.Equal(396000, departure.MaxWeight.Value);
            Assert.Equal(17, departure.SolutionID);
            Assert.Equal(PressureUnit.Hectopascal, departure.Weather.QNH.Unit);
            // Every switch message of the airport reaches the response.
            Assert.Contains("Flaps 5 used.", response.Message);
            Assert.Contains("Wet runway.", response.Message);
        }

        // Translation rule: a UI reply with return code 1 is a cancel.
        [Fact]
        public void CancelledUiGivesACancelledResponse()
        {
            var response = TranslateOpenUI.TranslateResponse(new AllaNorUIOut { ReturnCode = "1", ErrorMsg = "User cancelled" });

            Assert.False(response.IsValid);
            Assert.True(response.Cancelled);
            Assert.Equal("User cancelled", response.Error);
        }

        // The Windows service starts under mono-service, opens its host and stops on TERM.
        [Fact]
        public void ServiceRunsUnderMonoServiceAndStops()
        {
            string bin = Path.Combine(StandIn.RepoRoot, "108_SelnoTix", "src", "bin", "Debug", "net48");
            string lockFile = Path.Combine(Path.GetTempPath(), "grx" + Guid.NewGuid().ToString("N") + ".lock");
            var psi = new ProcessStartInfo("mono-service", string.Format("--debug \"-l:{0}\" \"-d:{1}\" \"{2}\"", lockFile, bin, Path.Combine(bin, "SelnoTixGarneRixUIWrapperService.exe"))) { UseShellExecute = false };
            using (var service = Process.Start(psi))
            {
                try
                {
                    Assert.False(service.WaitForExit(4000), "the service did not stay up");
                    Process.Start("kill", "-TERM " + service.Id).WaitForExit();
                    Assert.True(service.WaitForExit(30000), "the service did not stop");
                }
                finally
                {
                    if (!service.HasExited) service.Kill();
                    File.Delete(lockFile);
                }
            }
        }
    }

    /// <summary>Calls CallUIService inside the service's application domain.</summary>
    public class WrapperRunner : MarshalByRefObject
    {
        public string[] Open(Guid flight, bool withUser)
        {
            var request = new OpenUIRequest
            {
                FlightSpecification = new RWAFlightSpecification
                {
                    FlightSpecGuid = flight,
                    FlightNumber = "LH400",
                    User = withUser ? new User { UserName = "pilot1", Password = "secret1", Account = new Account { AccountICAO = "DLH" } } : null,
                    DepartureAirport = new Airport { ICAOCode = "EDDF" },
                    DestinationAirport = new Airport { ICAOCode = "KJFK" },
                    Acft = new Aircraft { TailNumber = "DABYA", Type = "B748", Engine = "GENX" }
                },
                Times = new FlightTimes { ScheduledTimeOfDeparture = new DateTime(2026, 12, 15, 10, 0, 0), EstimatedTimeOfArrival = new DateTime(2026, 12, 15, 18, 30, 0) }
            };
            if (withUser)
                Calculate();
            var response = new CallUIService().OpenGarneRixUI(request);
            return new[] { response.IsValid.ToString(), response.Error };
        }

        /// <summary>
        /// The user of the GarneRix UI: once its limits screen shows (on this thread, which runs the
        /// UI), Takeoff, Landing and Done are clicked in turn.
        /// </summary>
        private static void Calculate()
        {
            EventHandler click = null;
            click = (sender, e) =>
            {
                Form screen = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.Controls.Find("btnDone", true).Length > 0);
                if (screen == null)
                    return;
                Application.Idle -= click;
                foreach (string button in new[] { "btnTakeoff", "btnLanding", "btnDone" })
                    ((Button)screen.Controls.Find(button, true)[0]).PerformClick();
            };
            Application.Idle += click;
        }

        public bool Alive()
        {
            return new CallUIService().AliveGarneRixUI();
        }
    }
}
