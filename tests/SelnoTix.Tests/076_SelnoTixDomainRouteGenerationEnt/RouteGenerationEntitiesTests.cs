using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using SelnoTix.Domain.RouteGeneration.Entities;
using Xunit;

namespace SelnoTix.Tests.RouteGenerationEntities
{
    // The entities travel to and from the route-generation service with DataContractSerializer;
    // members typed as a base class rely on the KnownType lists of that base.
    public class RouteGenerationEntitiesTests
    {
        static T RoundTrip<T>(T value)
        {
            var serializer = new DataContractSerializer(typeof(T));
            var stream = new MemoryStream();
            serializer.WriteObject(stream, value);
            stream.Position = 0;
            return (T)serializer.ReadObject(stream);
        }

        static Length Nm(double v) => new Length { Unit = LengthUnit.NauticalMile, Value = v };

        [Fact]
        public void RouteRequestTravelsWithItsSpecification()
        {
            var request = RoundTrip(new RouteRequest
            {
                AutoValidate = true,
                RouteSpecification = new RouteSpecification
                {
                    AircraftDefinition = new TailnumberAircraftSpecification { Tailnumber = "D-ABCD" },
                    FromAirport = new Airport { ICAOCode = "EDDF" },
                    ToAirport = new Airport { ICAOCode = "LOWW" },
                    ViaPoints = new[] { new RouteNodeIdentifier { Identifier = "RID" } },
                    FlightRule = ATCFlightRule.IFR,
                    NumberOfRoutes = 3,
                },
            });

            var spec = request.RouteSpecification;
            Assert.True(request.AutoValidate);
            Assert.Equal("D-ABCD", Assert.IsType<TailnumberAircraftSpecification>(spec.AircraftDefinition).Tailnumber);
            Assert.Equal("LOWW", spec.ToAirport.ICAOCode);
            Assert.Equal("RID", spec.ViaPoints.Single().Identifier);
            Assert.Equal(ATCFlightRule.IFR, spec.FlightRule);
        }

        [Fact]
        public void GeneratedRouteKeepsPathAndUnits()
        {
            var route = RoundTrip(new Route
            {
                ATCRoute = "ANEKI Y163 NATOR",
                FlightLevel = 350,
                InitialSpeed = new Speed { Unit = SpeedUnit.Mach, Value = 78 },
                Length = Nm(326),
                Path = new[] { new RouteNode { NodeIdentifier = new RouteNodeIdentifier { Identifier = "ANEKI" }, RouteNodeType = RouteNodeType.Waypoint, AccumulatedDistance = Nm(12) } },
            });

            Assert.Equal("ANEKI Y163 NATOR", route.ATCRoute);
            Assert.Equal(SpeedUnit.Mach, route.InitialSpeed.Unit);
            Assert.Equal(LengthUnit.NauticalMile, route.Length.Unit);
            Assert.Equal(RouteNodeType.Waypoint, route.Path.Single().RouteNodeType);
            Assert.Equal(12, route.Path.Single().AccumulatedDistance.Value);
        }

        [Fact]
        public void FlightSpecificationKeepsAircraftAndAlternates()
        {
            var flight = RoundTrip(new FlightSpecification
            {
                AircraftDefinition = new ICAOIdentAircraftSpecification { ICAOIdent = "A320", MassAndBalanceData = new SimpleMassAndBalanceConfiguration { Name = "std" } },
                FlightLevel = 370,
                ETOPSAlternates = new System.Collections.Generic.List<Airport> { new Airport { ICAOCode = "BIKF" } },
                IsETOPSFlight = true,
            });

            var aircraft = Assert.IsType<ICAOIdentAircraftSpecification>(flight.AircraftDefinition);
            Assert.IsType<SimpleMassAndBalanceConfiguration>(aircraft.MassAndBalanceData);
            Assert.Equal(370, flight.FlightLevel);
            Assert.Equal("BIKF", flight.ETOPSAlternates.Single().ICAOCode);
        }

        [Fact]
        public void AircraftKeepsItsCertificationKinds()
        {
            var aircraft = RoundTrip(new Aircraft
            {
                TailNumber = "D-ABCD",
                Certifications = new AircraftCertification[] { new ETOPSCertification { EmergencyFlightDistance = Nm(400) } },
            });

            Assert.Equal(400, Assert.IsType<ETOPSCertification>(aircraft.Certifications.Single()).EmergencyFlightDistance.Value);
        }

        [Fact]
        public void PerformanceProfilesKeepTheirKinds()
        {
            var profiles = RoundTrip(new AircraftPerformanceProfile[]
            {
                new DiscreteCruiseProfile { ProfileName = "LRC", CruisePerformanceDataSet = new[] { new CruisePerformanceDataSeries { PerformanceDataPoints = new CruisePerformanceDataPoint[0] } } },
                new ETOPSCruiseProfile { PerformOxygenCalculations = true },
                new ReferencedPerformanceProfile { ReferencedProfileId = 7 },
            });

            Assert.Equal("LRC", Assert.IsType<DiscreteCruiseProfile>(profiles[0]).ProfileName);
            Assert.True(Assert.IsType<ETOPSCruiseProfile>(profiles[1]).PerformOxygenCalculations);
            Assert.Equal(7, Assert.IsType<ReferencedPerformanceProfile>(profiles[2]).ReferencedProfileId);
        }

        [Fact]
        public void MassAndBalanceKeepsCompartmentsAndArms()
        {
            var config = RoundTrip<MassAndBalanceConfiguration>(new CompartmentBasedMassAndBalanceConfiguration
            {
                Id = 4,
                CargoCompartments = new[] { new CargoCompartment { Identifier = "FWD", Arm = new StaticArmDefinition { Arm = 12.5 } } },
            });

            var compartments = Assert.IsType<CompartmentBasedMassAndBalanceConfiguration>(config);
            Assert.Equal(4, compartments.Id);
            Assert.Equal(12.5, Assert.IsType<StaticArmDefinition>(compartments.CargoCompartments.Single().Arm).Arm);
        }

        [Fact]
        public void AirportKeepsRunwaysAndFir()
        {
            var airport = RoundTrip(new Airport
            {
                ICAOCode = "EDDF",
                FIR = new FIR { ICAOCode = "EDGG", Name = "Langen" },
                Runways = new[] { new Runway { Description = "07C", Length = new Length { Unit = LengthUnit.Meter, Value = 4000 } } },
                ReferencePosition = new SphericPoint { Latitude = 50.03, Longitude = 8.57 },
            });

            Assert.Equal("EDGG", airport.FIR.ICAOCode);
            Assert.Equal(4000, airport.Runways.Single().Length.Value);
            Assert.Equal(8.57, airport.ReferencePosition.Longitude);
        }
    }
}
