/*
 * Tests the flight list logic: the KPI text of an optimized route read from the crew-briefing
 * service, the period filter's time windows, uploading a flight to the legacy schedule service and
 * reading it back as FLT text, departure grouping and fuel policy parsing. The service tests
 * register a URL with WebServiceFactoryFacade before getting the service, and the upload test
 * flips the static Network.IsConnected flag and restores it afterwards. Sharing the
 * "WebServiceFactories" collection keeps xUnit from running these tests in parallel with other
 * tests in that collection that use the same registrations.
 */
using System;
using System.IO;
using System.Linq;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.FlightList;
using SelnoTix.FlightList.RouteOptimization;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.Legacy.Connectivity;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.FlightList
{
    /// <summary>111's flight list logic that runs without WPF, over the stand-in's crew-briefing and legacy schedule services.</summary>
    [Collection("WebServiceFactories")]
    public class FlightListTests
    {
        /// <summary>
        /// Both service-backed tests use this user, and its account name "PPS-DEMO" is the one the
        /// upload test sends to, so reading the schedule back finds the uploaded flight.
        /// </summary>
        private static EUser DemoPilot()
            => new EUser(1, new EUserName("pilot1"), "secret1", new EAccount(1, "EKCH", "PPS-DEMO", new ASDirectory(Path.GetTempPath()), false));

        [Fact]
        public void OptimizedRouteKPIsOfTheAccountAreFormatted()
        {
            // The service must be registered before GetPPSToCrewBriefingService is called.
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(StandIn.Url("PPSToCrewBriefingService"));
            OptimizedRoute route;
            using (var service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                route = service.GetOptimizedRoutesList(DemoPilot()).Single(r => r.FlightLogId == 1);

            // Single fails the test if the route carries no KPI or several KPIs with this type id.
            var distance = route.KPIValues.Single(k => k.KPIType.Id == 1);
            var time = route.KPIValues.Single(k => k.KPIType.Id == 4);
            Assert.Equal("Distance saving: 17 NM", KPIValueFormatConverter.CreateFormatConverter(distance.KPIType).FormatPrimary(distance.KPIType, distance.Value, distance.Unit, distance.OriginalValue));
            Assert.IsType<TimeKPIFormatConverter>(KPIValueFormatConverter.CreateFormatConverter(time.KPIType));
            // The time converter is chosen both from the route's own KPI type and from the
            // domain's FlightTime type.
            Assert.IsType<TimeKPIFormatConverter>(KPIValueFormatConverter.CreateFormatConverter(Domain.ASInterfaces.EntityInterfaces.RouteOptimization.KPIType.FlightTime));
        }

        // An additional KPI whose new value is above the original (a loss) carries the loss sign alone.
        [Fact]
        public void AnAdditionalKPILossCarriesOneSign()
        {
            var fuel = new RouteOptimizationKPIType { Id = 5, Description = "Fuel" };
            // New value 5480 minus original 5200 gives 280, and it is positive, so it is written
            // as "+280 kg".
            Assert.Equal("Fuel: +280 kg", KPIValueFormatConverter.CreateFormatConverter(fuel).FormatAdditional(fuel, 5480, new RouteOptimizationUnit { Id = 3, Name = "kg" }, 5200));
        }

        // The period filter's named periods become STD windows of the grid; a name it doesn't know is refused.
        [Fact]
        public void ThePeriodFilterTurnsANamedPeriodIntoAnSTDWindow()
        {
            // The window starts at tomorrow's UTC midnight and ends one second before the next
            // midnight, 23:59:59.
            DateTime tomorrow = DateTime.UtcNow.Date.AddDays(1);
            var filter = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Tomorrow);
            Assert.Equal(tomorrow, filter.FromTime);
            Assert.Equal(tomorrow.AddDays(1).AddSeconds(-1), filter.ToTime);
            // The grid's filter descriptors carry the two bounds in this order, From then To.
            Assert.Equal(new object[] { filter.FromTime, filter.ToTime }, filter.FilterDescriptors.Cast<Telerik.Windows.Data.FilterDescriptor>().Select(f => f.Value));
            Assert.Throws<NotSupportedException>(() => new DateTimeFilterItem("Yesterday"));
        }

        [Fact]
        public void UploadedFlightsOfTheAccountBecomeFLTText()
        {
            WebServiceFactoryFacade.RegisterLegacyScheduledFlightService(StandIn.Url("LegacyScheduledFlightService"));
            // A random six-character suffix makes the flight number unique on each run, so the
            // Single call below matches only this upload even if earlier uploads are still stored.
            string flightNumber = "T" + Guid.NewGuid().ToString("N").Substring(0, 6).ToUpperInvariant();
            // A 09:15 departure becomes "STD;0915" and a yyyyMMdd "DOF" line, and the arrival one
            // hour later becomes "STA;1015".
            var std = new DateTime(2026, 12, 20, 9, 15, 0);
            using (var service = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                Assert.True(service.UploadFlights("PPS-DEMO", new ArrayOfClsUploadFlight { new clsUploadFlight { FLT = flightNumber, ACFT = "OY-DEM", DEP = "EKCH", DEST = "ESSA", ALT1 = "ESGG", STD = std, STA = std.AddHours(1), PAX = 80, CARGO = 500, FL = "350", CMD = "ABE", COP = "CDA" } }).SUCCEED);

            // This static flag is set only for the read and reset in the finally block, so the
            // tests that follow still see it as false.
            Network.IsConnected = true;
            try
            {
                var flight = LegacyFlightListMethods.GetAllScheduledFlights(DemoPilot()).Single(f => f.Ident == flightNumber);
                Assert.True(flight.ScheduleFlightID > 0);
                Assert.Equal(80, flight.TotalPax);
                var uniqueId = Guid.NewGuid();
                var lines = LegacyFlightListMethods.GetFLTFileContent(flight, uniqueId).Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                // The first eight lines come in a fixed order. Other lines are only checked for
                // being present, and the unique id passed in must be the last line.
                Assert.Equal(new[] { "PPSFLTVER", "FLT;" + flightNumber, "DEP;EKCH", "DEST;ESSA", "ACFT;OY-DEM", "STD;0915", "DOF;20261220", "STA;1015" }, lines.Take(8));
                Assert.Contains("ALT;ESGG", lines);
                Assert.Contains("CMD;ABE", lines);
                Assert.Contains("AUTOMAN;AUTO", lines);
                Assert.Equal("UNIQUEID;" + uniqueId, lines.Last());
            }
            finally
            {
                Network.IsConnected = false;
            }
        }

        // A flight's FLT text made from its own fields: the alternate's flight level on its own line.
        [Fact]
        public void TheAlternateFlightLevelGoesIntoTheFLTText()
        {
            // The constructor's 350 becomes "FL;350", and the FLA1 initializer adds a separate
            // "FLA1;120" line.
            var flight = new LegacyFlightListItem("OY-DEM", new DateTime(2026, 12, 20, 9, 15, 0), "EKCH", "ESSA", "ESGG", "", "", "", 350) { FLA1 = "120" };
            var lines = LegacyFlightListMethods.GetFLTFileContent(flight).Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal(new[] { "FL;350", "FLA1;120" }, lines.Where(l => l.StartsWith("FL;") || l.StartsWith("FLA1;")));
        }

        // A departure moved from today to three months ahead is grouped as later, like a flight made for that date; one moved a year back, to the same week number, as past.
        [Fact]
        public void AMovedDepartureIsRegrouped()
        {
            var flight = new LegacyFlightListItem("OY-DEM", DateTime.UtcNow, "EKCH", "ESSA", "ESGG", "", "", "", 350);
            flight.SchTimeDep = DateTime.UtcNow.AddMonths(3);
            Assert.Equal(22, flight.STDGroup);
            // 364 days is exactly 52 weeks, so the date keeps its weekday and week number but
            // falls in the past.
            flight.SchTimeDep = DateTime.UtcNow.AddDays(-364);
            Assert.Equal(1, flight.STDGroup);
        }

        // The crew-briefing fuel policy code and value of a flight row; a zero value falls back to the alternate.
        [Fact]
        public void FuelPolicyCodeAndValueOfAFlightRow()
        {
            Assert.Equal(Domain.ASInterfaces.EntityInterfaces.FuelLoadPolicyType.TotalFuel, FlightListItemHandler.getFuelPolicyType("3"));
            // Text that is not a known code maps to Unknown instead of throwing.
            Assert.Equal(Domain.ASInterfaces.EntityInterfaces.FuelLoadPolicyType.Unknown, FlightListItemHandler.getFuelPolicyType("x"));
            // A policy value of "0" falls back to the alternate "4200", read in the given kilogram
            // unit.
            Assert.Equal(4200, FlightListItemHandler.getFuelPolicyValue("0", new Utility.ASUnits.ASMass.Kilogram(), "4200").In<Utility.ASUnits.ASMass.Kilogram>());
        }
    }
}
