using System;
using System.IO;
using System.Windows.Forms;
using FastRouting;
using PPSData;
using PPSData.FastroutingData;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.RouteDataController
{
    /// <summary>
    /// FastRouting (065) run in the planning program's process on the ini file that the route data controller writes
    /// into the user's communications folder; its window (a display: the tests run under xvfb-run) is closed once it
    /// is up, minimized first so that it keeps its settings as they are.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FastRoutingTests
    {
        /// <summary>Runs the call and closes FastRouting's window once it is shown modally; what FastRouting started with.</summary>
        internal static (FastroutingMode Mode, string Route, int FlightLevel) RunAndClose(Action start)
        {
            var seen = (Mode: FastroutingMode.Normal, Route: (string)null, FlightLevel: 0);
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                var form = clsMain.MainForm;
                if (form == null || !form.Modal)
                    return;
                timer.Stop();
                seen = (StartData.StartUpMode, StartData.ATCRoute, StartData.FlightLevel);
                form.WindowState = FormWindowState.Minimized;
                form.Close();
            };
            clsMain.MainForm = null;
            timer.Start();
            start();
            timer.Dispose();
            return seen;
        }

        // J7: a route shown in FastRouting: the helper's ini file in ShowRoute mode, FastRouting opened on it in that
        // mode. FastRouting takes an ini file only on a drive-qualified path (065's check, a Windows path): the folder
        // is named "C:" and the file handed on as "C:\Fastrouting.ini" (MONO_IOMAP=all, as the README runs the tests).
        [Fact]
        public void RouteIsShownInFastRouting()
        {
            using (var installed = new InstalledFlight())
            {
                var folder = new ASDirectory(Path.Combine(installed.Installation.SharedPath, "C:"));
                folder.Create(false);
                string ini = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.ShowRoute, installed.Installation.User,
                    Guid.NewGuid(), "EDDF", "EDDM", 350, Nav2.ValidTime, (EAircraft)installed.Aircraft(), folder, false, "", "FFM UL975 TABUM", "", false, null,
                    new EInstrumentalFlightRules());

                var lines = File.ReadAllLines(ini);
                Assert.Equal("SHOWROUTE;", lines[0]);
                Assert.Contains("ADEP;", lines);
                Assert.Contains("ATCROUTE;FFM UL975 TABUM", lines);
                Assert.Contains("STD;202403011200", lines);
                Assert.Contains("FLIGHTRULES;I", lines);
                var seen = RunAndClose(() => new frmMain().Main(Path.Combine(installed.Installation.SharedPath, "C:\\Fastrouting.ini")));
                Assert.Equal((FastroutingMode.ShowRoute, "FFM UL975 TABUM", 350), seen);
            }
        }
    }
}
