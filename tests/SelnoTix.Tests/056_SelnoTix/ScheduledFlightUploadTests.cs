using System;
using System.IO;
using System.Linq;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.AutoUploadService;
using SelnoTix.Controller.AutoUploadService.Configuration;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler;
using SelnoTix.Domain.ASUploadScheduleFlight.Adapter;
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.UploadScheduleFlight
{
    /// <summary>
    /// Flights of the stand-in's schedule (uploaded through its legacy scheduled-flight service) and crew
    /// briefing (its flight registration rows), as the auto-upload service fetches and chooses them.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class ScheduledFlightUploadTests : IDisposable
    {
        private readonly string shared = Path.Combine(Path.GetTempPath(), "p056", Guid.NewGuid().ToString("N"));
        private readonly EUser user;
        private readonly string flt = "S" + Guid.NewGuid().ToString("N").Substring(0, 6);
        private readonly DateTime std = DateTime.UtcNow.AddHours(5);

        public ScheduledFlightUploadTests()
        {
            var account = new EAccount(1, "EDDF", "PPS-DEMO", new ASDirectory(Path.Combine(shared, "EDDF")), false);
            user = new EUser(1, new EUserName("pilot1"), "secret1", account);
            WebServiceFactoryFacade.RegisterLegacyScheduledFlightService(ASWebServices.StandIn.Url("LegacyScheduledFlightService"));
            WebServiceFactoryFacade.RegisterRetrieveScheduledFlightService(ASWebServices.StandIn.Url("RetrieveScheduledFlightService"));
            WebServiceFactoryFacade.RegisterFlightRegistrationService(ASWebServices.StandIn.Url("FlightRegistrationService"));
            var stdMinutes = new DateTime(std.Year, std.Month, std.Day, std.Hour, std.Minute, 0);
            using (var client = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                Assert.True(client.UploadFlights("PPS-DEMO", new ArrayOfClsUploadFlight { new clsUploadFlight {
                    FLT = flt, ACFT = "OY-DEM", DEP = "EKCH", DEST = "ESSA", ALT1 = "ESGG", STD = stdMinutes, STA = stdMinutes.AddMinutes(65),
                    PAX = 120, CARGO = 800, FL = "350", CMD = "ABE", COP = "CDA" } }).SUCCEED);
            // The crew briefing registered the flight (by the schedule's id) with another tail and 90 pax.
            int id = ASWebServices.StandIn.Records("scheduledflights").ToList().FindIndex(l => l.Split(';')[1] == flt) + 1;
            File.AppendAllText(Path.Combine(ASWebServices.StandIn.Folder, "data", "records", "registeredflights.txt"),
                string.Join(";", "PPS-DEMO", id, "OY-CBX", flt, "EKCH", "ESSA", "ESGG", "", stdMinutes.ToString("s"), stdMinutes.AddMinutes(65).ToString("s"),
                            "370", "DCT NEXEN DCT", "EKCHESSA01", "90", "5200", "65", "false", "PIC:ABE,FO:CDA") + Environment.NewLine);
        }

        public void Dispose()
        {
            Config.ResetUserConfiguration(new User(user.UserNameString, user.Password, new Account("EDDF")));
            if (Directory.Exists(shared)) Directory.Delete(shared, true);
        }

        // The scheduled-flight source takes the account's flights (the old service: the feature
        // setting is off by default) with the crew briefing's data beside them.
        [Fact]
        public void ScheduledFlightsAreListedWithTheirCrewBriefing()
        {
            WebServiceFactoryFacade.RegisterTokenService(ASWebServices.StandIn.Url("TokenService"));
            string corporate = Path.Combine(shared, "EDDF", "Configuration", "CorporateSettings.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(corporate));
            File.WriteAllText(corporate, "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"UseNewWebservice\" Value=\"0\"/></SettingsDivision></CorporateSettings>");
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(shared), "http://127.0.0.1:9", new DirectoryInfo(Path.Combine(shared, "cache"))));
            CScheduledFlightAutoCollection flights = new WebserviceScheduledFlightSource(null, null).GetScheduledFlights(user);

            IEScheduledFlightAuto flight = flights.Single(f => f.Flt == flt);
            Assert.Equal(new[] { "OY-DEM", "EKCH", "ESSA", "ESGG", "ABE", "CDA" }, new[] { flight.Acft, flight.Dep, flight.Dest, flight.Alt1, flight.Cmd, flight.Cop });
            Assert.Equal(new[] { "OY-CBX", "370", "DCT NEXEN DCT" }, new[] { flight.CbAcft, flight.CbFl, flight.CbAtcRoute });
            Assert.True(flights.Items.Zip(flights.Items.Skip(1), (a, b) => a.Std >= b.Std).All(x => x));
        }

        // The new service's record and the crew briefing's plan become one flight; its next-leg
        // line carries the schedule's date, times and airports.
        [Fact]
        public void ScheduleAndCrewBriefingAreMergedPerFlight()
        {
            IEScheduledFlightAuto flight = MUploadScheduleFlightWsAdapter.GetFlightsForAutoUploadNew(user).Single(f => f.Flt == flt);

            Assert.Equal("AUTO", flight.Automan);
            Assert.Equal(0, flight.Std.Second);
            Assert.Equal(new[] { "OY-DEM", "OY-CBX", "ESSA", "90" }, new[] { flight.Acft, flight.CbAcft, flight.CbDest, flight.TotalCbPax.ToString() });
            string[] line = MUploadScheduleFlightWsAdapter.GetFLTNextLegDataX(flight).Split(';');
            Assert.Equal(new[] { std.ToString("yyyyMMdd"), std.ToString("HHmm"), flight.Flt, "EKCH", "ESSA", "ESGG", "" }, new[] { line[0], line[1], line[3], line[4], line[5], line[6], line[8] });
            // The line built from the service's record has the same layout, the schedule's pax after the crew.
            Assert.Equal(line.Take(33).Append("120"), flight.NextLegFLTData.Split(';').Take(34));
        }

        // Of the flights, those inside the upload window go for calculation: a new one, or one
        // whose aircraft changed since the crew briefing's calculation; one beyond it waits.
        [Fact]
        public void FlightsReadyForUploadAreChosen()
        {
            var settings = new ScheduledFlightPlanningSettings { UploadHours = "6,12", LatestUpdateMinutes = "30", PaxDifference = "10", CargoDifference = "500", ZeroFuelMassDifference = "500" };
            var late = new EScheduledFlightAuto("", Guid.NewGuid()) { Flt = "LATE", Acft = "OY-ABC", Dep = "EKCH", Dest = "ESSA", Automan = "AUTO", Std = DateTime.UtcNow.AddHours(20) };
            var flights = MUploadScheduleFlightWsAdapter.GetFlightsForAutoUploadNew(user).Where(f => f.Flt == flt).Concat(new[] { late });

            CScheduledFlightAutoCollection ready = new CScheduledFlightAutoCollection(flights, new EDefaultAutoUploadFlightChooser(settings, null)).GetFlightsReadyForUpload();

            IEScheduledFlightAuto chosen = ready.Single();
            Assert.Equal(flt, chosen.Flt);
            Assert.Equal(CalculationState.Calculation, chosen.CalculationOfFlight);
            Assert.Equal(CalculationState.NothingToDo, late.CalculationOfFlight);
        }

        // A flight skipped for want of an aircraft is mailed, through the crew-briefing service,
        // to the address that the account's email.txt gives for that type, from its sender address.
        [Fact]
        public void SkippedFlightIsMailedToTheAccountsAddress()
        {
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(ASWebServices.StandIn.Url("PPSToCrewBriefingService"));
            Directory.CreateDirectory(Path.Combine(shared, "EDDF", "Configuration"));
            string ops = flt + "@ops.example";
            File.WriteAllLines(Path.Combine(shared, "EDDF", "Configuration", "email.txt"), new[] { "NOACFT," + ops, "SENDER,pps@ops.example" });
            var flight = new EScheduledFlightAuto("", Guid.NewGuid()) { Flt = flt, Dep = "EKCH", Dest = "ESSA", Std = std };

            var state = new EDefaultAutoUploadFlightChooser(new ScheduledFlightPlanningSettings(), null)
                .ShouldFlightBeUploaded(flight, new MSendEmailManager(user, "AutoUpload_v2.1"), out string reason);

            Assert.Equal(CalculationState.NothingToDo, state);
            string[] mail = ASWebServices.StandIn.Records("emails").Select(l => l.Split(';')).Single(r => r[3] == ops);
            Assert.Equal(new[] { "pps@ops.example", "AutoUpload_v2.1" }, new[] { mail[2], mail[7] });
            Assert.StartsWith("AutoUpload - Skip flight - No aircraft", mail[4]);
            Assert.Contains("PPSName: PPS-DEMO", mail[5]);
        }
    }
}
