/*
 * Checks the enroute terrain analysis manager end to end. It builds a request from a flight log, a
 * list of escape airports and option strings, then calls the registered terrain analysis service.
 * It turns the answer into a result with a state, a report, an error text and a maximum take-off
 * weight. Helpers build a flight log whose route is a list of data points that share one flight
 * level, time, speed and fuel, in the weight unit a test picks. Further tests cover the option
 * string converters and the weight conversion to ASMass and back.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Utility.ASUnits.ASMass;
using Xunit;
using WeightUnit = SelnoTix.Domain.ServiceInterfaces.Entity.WeightUnit;
using TimeUnit = SelnoTix.Domain.ServiceInterfaces.Entity.TimeUnit;
using SpeedUnit = SelnoTix.Domain.ServiceInterfaces.Entity.SpeedUnit;

namespace SelnoTix.Tests.DomainASEnrouteTerrainAnalysis
{
    /// <summary>
    /// The manager as 036's handler calls it, through the adapter to the stand-in's terrain analysis service.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class EnrouteTerrainAnalysisTests
    {
        /// <summary>
        /// The user is not given to the manager; it is passed into each calculation.
        /// </summary>
        private readonly EnrouteTerrainAnalysisManager manager = new EnrouteTerrainAnalysisManager();
        private readonly EUser user = new EUser(1, new EUserName("dispatch1"), "secret3", null);

        public EnrouteTerrainAnalysisTests()
        {
            // The service URL is registered again for every test instance, before its test runs.
            WebServiceFactoryFacade.RegisterEnrouteTerrainAnalysisService(StandIn.Url("EnrouteTerrainAnalysisService"));
        }

        /// <summary>
        /// Elevation is fixed at 100 for every airport; only the identifier and position vary.
        /// </summary>
        private static EDTOAirport Airport(string icao, double lat, double lon) =>
            new EDTOAirport { Identifier = icao, Elevation = 100, Position = new EDTOSphericPoint { Latitude = lat, Longitude = lon } };

        /// <summary>
        /// Every point gets flight level 350, 10 minutes, 450 knots and 9000 kg of remaining fuel;
        /// only the name and position differ.
        /// </summary>
        private static EDTODataPoint Point(string name, double lat, double lon) => new EDTODataPoint
        {
            WaypointData = new EDTOWaypointData { WaypointId = name, WaypointName = name, Latitude = lat, Longitude = lon },
            FlightData = new EDTOFlightData { FlightLevel = 350, AccumulatedTime = new EDTOTime { Value = 10, Unit = TimeUnit.Minutes }, TrueAirSpeed = new EDTOSpeed { Value = 450, Unit = SpeedUnit.Knots } },
            FuelData = new EDTOFuelData { RemainingFuel = new EDTOWeight { Value = 9000, Unit = WeightUnit.Kilogram } },
        };

        /// <summary>
        /// The chosen unit applies to both the aircraft's weight unit and the 73500 maximum
        /// take-off weight, while the points' fuel stays in kilograms.
        /// </summary>
        private static EDTOFlightLog FlightLog(WeightUnit unit, params EDTODataPoint[] points) => new EDTOFlightLog
        {
            FlightSpecification = new EDTOFlightSpecification
            {
                Gufi = Guid.NewGuid(),
                User = new EDTOUser { Account = new EDTOAccount { AccountICAO = "SNX" } },
                Dispatcher = new EDTOCrewMember { CrewMemberID = "D1" },
                DepartureAirport = Airport("LOWI", 47.26, 11.34),
                DestinationAirport = Airport("LIPZ", 45.50, 12.35),
                Aircraft = new EDTOAircraft { AircraftTailNumber = "OE-SNX", AircraftWeightUnit = unit, AircraftTypeSpecification = new EDTOAircraftTypeSpecification { AircraftType = new EDTOAircraftType { AircraftTypeName = "A320" }, EngineType = "CFM" } },
            },
            AircraftWeights = new EDTOAircraftWeights { MaxTakeOffWeight = new EDTOWeight { Value = 73500, Unit = unit } },
            PathwayData = new EDTOPathwayData { DestinationData = new List<EDTODataPoint>(points) },
        };

        /// <summary>
        /// Only the calculation type, maxDepress and the airports vary between tests; the other
        /// arguments are the same for every call.
        /// </summary>
        private EnrouteTerrainAnalysisResult Calculate(EDTOFlightLog log, string type, int maxDepress, params EDTOAirport[] airports) =>
            manager.CalculateEnrouteTerrainAnalysis(user, log, airports, "TRUE", "optimum", type, maxDepress, 200);

        // A route within reach of the escape airports keeps its take-off weight, with the report.
        [Fact]
        public void CoveredRouteGivesReportAndMaxTakeOffWeight()
        {
            var log = FlightLog(WeightUnit.Kilogram, Point("LOWI", 47.26, 11.34), Point("BZO", 46.46, 11.33), Point("LIPZ", 45.50, 12.35));
            // Both end airports are also escape airports, and BZO lies between them.
            var result = Calculate(log, "Depress", 120, Airport("LIPZ", 45.50, 12.35), Airport("LOWI", 47.26, 11.34));

            Assert.NotEqual(EnrouteTerrainAnalysisResultStateTypes.Error, result.State);
            // With a covered route the result carries the log's 73500 unchanged, in the domain's
            // own weight unit.
            Assert.Equal(73500, result.MaxTakeOffWeight.Value);
            Assert.Equal(Domain.ASEnrouteTerrainAnalysis.Entities.WeightUnit.Kilogram, result.MaxTakeOffWeight.Unit);
            Assert.Contains("BZO", result.Report);
            Assert.Contains("PAX O2 12 MIN, 10000 FT FOR 12 MIN", result.Report);
            // The service's own messages are kept apart under their message type.
            Assert.NotEmpty(result.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrainAnalysisServiceMessage));
        }

        // The service's error state comes back as the result's error; no weight.
        [Fact]
        public void UncoveredPointIsAnError()
        {
            var log = FlightLog(WeightUnit.Pound, Point("LOWI", 47.26, 11.34), Point("FAR", 40.0, 20.0));
            // The lowercase type text is accepted, and FAR lies far from LOWI, the only airport
            // given.
            var result = Calculate(log, "depress", 120, Airport("LOWI", 47.26, 11.34));

            Assert.Equal(EnrouteTerrainAnalysisResultStateTypes.Error, result.State);
            // The error names the uncovered point FAR and does not list LOWI followed by a comma.
            Assert.Contains("FAR", result.Error);
            Assert.DoesNotContain("LOWI,", result.Error);
            Assert.Null(result.MaxTakeOffWeight);
        }

        // Error paths of the request and the service call: no airports, tonnes and a validation fault become error results.
        [Fact]
        public void FailuresBecomeErrorResults()
        {
            var log = FlightLog(WeightUnit.Kilogram, Point("LOWI", 47.26, 11.34));
            // An empty airport list gives an error result pointing to the log file rather than an
            // exception.
            Assert.Contains("See the logfile", Calculate(log, "Depress", 120).Error);
            // Tonnes as the weight unit likewise ends in the log file error.
            Assert.Contains("See the logfile", Calculate(FlightLog(WeightUnit.Tonnes, Point("A", 1, 1)), "Depress", 120, Airport("LOWI", 47.26, 11.34)).Error);

            // A log with no points reaches the service, whose validation fault text is carried
            // into Error with the fault type as a prefix.
            var empty = Calculate(FlightLog(WeightUnit.Kilogram), "Depress", 120, Airport("LOWI", 47.26, 11.34));
            Assert.Contains("FaultException<ValidationFault> - The flight has no route points.", empty.Error);
        }

        // Option strings in any case; unknown text gives NoValue.
        [Fact]
        public void OptionStrings()
        {
            // FALSE in capitals matches DepressMandatory.False, as engineINOP below matches
            // EngineInop.
            Assert.Equal(DepressMandatory.False, Converter.ConverToDepressMandatory("FALSE"));
            Assert.Equal(DriftDownMethod.Two, Converter.ConverToDriftDownMethod("Two"));
            Assert.Equal(CalculationType.EngineInop, Converter.ConvertToCalculationType("engineINOP"));
            Assert.Equal(CalculationType.NoValue, Converter.ConvertToCalculationType("both"));
        }

        // A weight keeps its unit on the way to and from ASMass.
        [Fact]
        public void WeightToASMass()
        {
            // Pound must map to the ASMass Pound unit, and back to Pound through the Weight
            // constructor.
            var mass = new Weight { Value = 1000, Unit = Domain.ASEnrouteTerrainAnalysis.Entities.WeightUnit.Pound }.ToASMass();
            Assert.IsType<Pound>(mass.Unit);
            Assert.Equal(Domain.ASEnrouteTerrainAnalysis.Entities.WeightUnit.Pound, new Weight(mass).Unit);
        }
    }
}
