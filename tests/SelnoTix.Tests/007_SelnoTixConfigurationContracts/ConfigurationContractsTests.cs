using System;
using System.Linq;
using Newtonsoft.Json;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.Airport.Suitability;
using SelnoTix.Configuration.Contracts.AirportWatch.UiSettings;
using SelnoTix.Configuration.Contracts.FlightWatch.UiSettings;
using SelnoTix.Configuration.Contracts.PPS;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using SelnoTix.Configuration.Contracts.Sample;
using Xunit;

namespace SelnoTix.Tests.ConfigurationContracts
{
    public class ConfigurationContractsTests
    {
        static T RoundTrip<T>(T value) => JsonConvert.DeserializeObject<T>(JsonConvert.SerializeObject(value));

        [Fact]
        public void EnvelopeKeepsIdTimeAndScopeThroughJson()
        {
            var id = Guid.NewGuid();
            var back = RoundTrip(new ConfigurationEnvelope<UpdatedSinceContract>
            {
                Id = id, TimeStamp = new DateTime(2024, 3, 15, 7, 30, 0, DateTimeKind.Utc),
                Specificity = ConfigurationSpecificity.Customer, Configuration = new UpdatedSinceContract { ContractName = "x" }
            });
            Assert.Equal(id, back.Id);
            Assert.Equal(new DateTime(2024, 3, 15, 7, 30, 0), back.TimeStamp);
            Assert.Equal("Customer", back.Specificity.Value);
            Assert.NotSame(ConfigurationSpecificity.User, ConfigurationSpecificity.User);
        }

        [Fact]
        public void UpdatedSinceQueryCarriesTheStoredKey()
        {
            var json = JsonConvert.SerializeObject(new UpdatedSinceContract { ContractName = ConfigurationType.AirportWatchConstraint, Since = new DateTime(2024, 1, 1) });
            Assert.Contains("\"ContractName\":\"AirportWatchConstraintContract\"", json);
            Assert.Equal("ScheduledFlightPlanningSetting", ConfigurationType.ScheduledFlightPlanningSetting);
        }

        [Fact]
        public void PpsBundleReadsPrinterLayoutFromJson()
        {
            var pps = JsonConvert.DeserializeObject<PpsSettingsContract>(
                "{\"PrinterSettings\":{\"Specificity\":{\"value\":\"Global\"},\"Configuration\":{\"PortraitPrinter\":{\"FontSize\":9,\"PageLengthLines\":72}}}}");
            Assert.Equal("Global", pps.PrinterSettings.Specificity.Value);
            Assert.Equal(72, pps.PrinterSettings.Configuration.PortraitPrinter.PageLengthLines);
            Assert.Null(pps.PrinterSettings.Configuration.LandscapePrinter);
            Assert.Null(pps.ScheduledFlightPlanningSettings);
        }

        [Fact]
        public void ScheduledPlanningLimitsDefaultToZeroWhenAbsent()
        {
            var s = JsonConvert.DeserializeObject<ScheduledFlightPlanningSettingsContract>("{\"PaxDifference\":5,\"AllowDCTRoutes\":true,\"UseRouteFromType\":\"Stored\"}");
            Assert.Equal(5, s.PaxDifference);
            Assert.Equal(0, s.CargoDifference);
            Assert.True(s.AllowDCTRoutes);
            Assert.Equal("Stored", s.UseRouteFromType);
        }

        [Fact]
        public void RunwayExceptionCarriesTheDefaultAerodromeLimits()
        {
            var runway = Guid.NewGuid();
            var back = RoundTrip(new SuitabilityRunwayExceptionContract
            {
                RunwayId = runway,
                Aerodromes = new[] { new Aerodrome { UsageDesignation = "DEST", SuitabilityData = new SuitabilityData { Visibility = new SuitabilityMeasure { Caution = 1500, Warning = 800 }, WeatherPhenomena = new[] { "TS" } } } }
            });
            Assert.Equal(runway, back.RunwayId);
            var data = back.Aerodromes.Single().SuitabilityData;
            Assert.Equal(800, data.Visibility.Warning);
            Assert.Equal("TS", data.WeatherPhenomena.Single());
        }

        [Fact]
        public void AirportWatchLayersAndRunwaysSurviveJson()
        {
            var back = RoundTrip(new AirportWatchUiSettingsContract
            {
                Layers = new LayerState { Fir = new FirState { ShowLabels = true }, Precipitation = new PrecipitationState { Opacity = 60 } },
                AirportDisplay = new[] { new AirportDisplay { Icao = "EDDF", Runways = new[] { new RunwayDisplayState { Designator = "25C", Hide = true } } } },
                FlightListShownColumns = new[] { new SelnoTix.Configuration.Contracts.AirportWatch.UiSettings.FlightListColumn { Property = "Callsign", Display = "CS" } }
            });
            Assert.True(back.Layers.Fir.ShowLabels);
            Assert.Equal(60, back.Layers.Precipitation.Opacity);
            Assert.True(back.AirportDisplay.Single().Runways.Single().Hide);
            Assert.Equal("Callsign", back.FlightListShownColumns.Single().Property);
        }

        [Fact]
        public void FlightWatchSwxProviderIsStoredAsNumberAndTimeoutStaysUnset()
        {
            var json = JsonConvert.SerializeObject(new FlightWatchUiSettingsContract
            {
                SettingsState = new UiSettingState { SwxJetStreamsSettings = new SwxLayerSettings { GeneratingCentre = SwxProvider.Washington, FlightLevel = SwxFlightLevel.Medium } },
                AircraftTailIconMapping = new[] { new AircraftTailIconMapping { Tail = "DAIPA", Icon = "a320" } }
            });
            Assert.Contains("\"GeneratingCentre\":1", json);
            var back = JsonConvert.DeserializeObject<FlightWatchUiSettingsContract>(json);
            Assert.Null(back.NotificationTimeoutSeconds);
            Assert.Equal(SwxFlightLevel.Medium, back.SettingsState.SwxJetStreamsSettings.FlightLevel);
            Assert.Equal("a320", back.AircraftTailIconMapping.Single().Icon);
        }

        [Fact]
        public void SampleContractRoundTripsEveryCommonType()
        {
            var guid = Guid.NewGuid();
            var back = RoundTrip(new SampleConfigurationContract { PropBool = true, PropInt = 7, PropString = "s", PropGuid = guid, PropDateTime = new DateTime(2020, 2, 1), PropEnumerable = new[] { "a", "b" } });
            Assert.True(back.PropBool);
            Assert.Equal(guid, back.PropGuid);
            Assert.Equal(new DateTime(2020, 2, 1), back.PropDateTime);
            Assert.Equal(new[] { "a", "b" }, back.PropEnumerable);
        }
    }
}
