using System;
using System.IO;
using ASInterfaces.UserInterfaces;
using Moq;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.RouteDataController
{
    /// <summary>
    /// The FastRouting start file (Fastrouting.ini) that the route data controller writes for FastRouting (065), which
    /// it then runs in its own process: to show a route and to build one.
    /// </summary>
    public class FastRoutingTests
    {
        private static readonly DateTime Std = new DateTime(2024, 3, 1, 12, 5, 0);

        internal static IUser User(string name) => Mock.Of<IUser>(u => u.UserName.UserName == name);

        private static ASDirectory Folder()
        {
            var folder = new ASDirectory(Path.Combine(Path.GetTempPath(), "fastrouting-" + Guid.NewGuid().ToString("N")));
            folder.Create(false);
            return folder;
        }

        // A route to show: SHOWROUTE first, the airports and aircraft left out, the route, level, time and user.
        [Fact]
        public void ShowRouteFileCarriesTheRouteOnly()
        {
            var folder = Folder();
            string ini = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.ShowRoute, User("pilot1"),
                Guid.Empty, "EDDF", "EDDM", 350, Std, new EAircraft { Name = "B737" }, folder, false, "", "FFM UL975 TABUM", "", false, null, new EInstrumentalFlightRules());

            Assert.Equal(Path.Combine(folder.Path, "Fastrouting.ini"), ini);
            Assert.Equal(new[]
            {
                "SHOWROUTE;", "UniqueId;" + Guid.Empty, "ADEP;", "DEST;", "ACFT;", "FLIGHTLEVEL;350", "STD;202403011205",
                "ATCROUTE;FFM UL975 TABUM", "OUTPUTDIR;" + folder.Path, "ISEROPSFLIGHT;False", "ISPDPFLIGHT;False", "EROPSAIRPORTLIST;",
                "USER;pilot1", "FLIGHTRULES;I"
            }, File.ReadAllLines(ini));
            Directory.Delete(folder.Path, true);
        }

        // A route to build: the flight's airports and aircraft, its time in the Gregorian calendar whatever the
        // machine's culture, a new route when none is given, the EROPS alternates; a missing output folder is refused
        // before anything is written.
        [Fact]
        public void NormalFileCarriesTheFlightAndAMissingFolderIsRefused()
        {
            var folder = Folder();
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("th-TH"); // Buddhist calendar
            string ini;
            try
            {
                ini = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.Normal, User("pilot1"),
                    Guid.Empty, "EDDF", "EDDM", 350, Std, "B737", folder, true, "EDDK,EDDN", null, "", false, null, new EInstrumentalFlightRules());
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }

            var lines = File.ReadAllLines(ini);
            Assert.Equal("UniqueId;" + Guid.Empty, lines[0]);
            Assert.Contains("STD;202403011205", lines);
            Assert.Contains("ADEP;EDDF", lines);
            Assert.Contains("ACFT;B737", lines);
            Assert.Contains("ATCROUTE;NewRoute", lines);
            Assert.Contains("ISEROPSFLIGHT;True", lines);
            Assert.Contains("EROPSAIRPORTLIST;EDDK,EDDN", lines);
            Directory.Delete(folder.Path, true);

            Assert.Throws<Exception>(() => FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.Normal, User("pilot1"),
                Guid.Empty, "EDDF", "EDDM", 350, Std, "B737", folder, false, "", "DCT", "", false, null, new EInstrumentalFlightRules()));
        }
    }
}
