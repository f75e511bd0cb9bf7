/*
 * Checks that the flight service and escape routing data contracts survive DataContractSerializer
 * round trips, through a file or through the in-memory RoundTrip helper, and that values derived
 * from the restored objects are still right. The derived values include ATC speed and level
 * strings, ICAO equipment codes, waypoint text, passenger totals and pound conversions. One test
 * reflects the escape routing service contract and checks its namespace and operation names. Each
 * test builds its own objects and shares no state with the others.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel.Description;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.EscapeRouting.Service;
using SelnoTix.EscapeRouting.Service.DataContracts;
using SelnoTix.Utility.ASUnits.ASMass;
using Xunit;

namespace SelnoTix.Tests.ServiceDtos
{
    public class ServiceDtoTests
    {
        /// <summary>
        /// Serializes the value into memory and passes back the written XML as UTF-8 text through
        /// xml. It then returns a new object deserialized from the same bytes, so callers can check
        /// both the wire form and the restored object.
        /// </summary>
        private static T RoundTrip<T>(T value, out string xml)
        {
            var serializer = new DataContractSerializer(typeof(T));
            using (var stream = new MemoryStream())
            {
                serializer.WriteObject(stream, value);
                // ToArray copies the whole buffer whatever the stream position, so this reads
                // everything just written.
                xml = System.Text.Encoding.UTF8.GetString(stream.ToArray());
                // ReadObject starts at the current position; without rewinding it would start at
                // the end of the written data and fail.
                stream.Position = 0;
                return (T)serializer.ReadObject(stream);
            }
        }

        // The draft flight is written to a file and read back as 034's save/load commands do.
        [Fact]
        public void DraftFlightIsSavedToAFileAndLoadedBack()
        {
            var draft = new DTOFlightDraft
            {
                DraftFlightStatus = DraftFlightStatus.Waiting,
                ATCCallsign = "ABC123",
                Flightlevel = 350,
                FilingFlightLevelUnit = EDTOFlightLevelUnit.FlightLevel,
                Aircraft = new EDTOAircraft { AircraftName = "B738", TrueAirSpeed = new EDTOSpeed { Value = 450, Unit = SpeedUnit.Knot } },
                DepartureAirport = new EDTOAirport { Identifier = "EDDF" },
                FlightRoute = new EDTORoute { ATCRoute = "ANEKI Y163 NATOR", ValidationState = new EDTORouteValidationState { IsNAVValid = true } },
            };
            // GetTempFileName already creates an empty file; File.Create below truncates and
            // overwrites it.
            string path = Path.GetTempFileName();
            // The finally block removes the temporary file even when an assertion fails.
            try
            {
                // The write stream is disposed before reading, so the whole document is on disk
                // when the second stream opens the file.
                using (var fileStream = File.Create(path))
                    new DataContractSerializer(typeof(DTOFlightDraft)).WriteObject(fileStream, draft);
                DTOFlightDraft loaded;
                using (var fileStream = File.OpenRead(path))
                    loaded = new DataContractSerializer(typeof(DTOFlightDraft)).ReadObject(fileStream) as DTOFlightDraft;

                Assert.Equal(DraftFlightStatus.Waiting, loaded.DraftFlightStatus);
                Assert.Equal("EDDF", loaded.DepartureAirport.Identifier);
                Assert.Equal("ANEKI Y163 NATOR", loaded.FlightRoute.ATCRoute);
                Assert.True(loaded.FlightRoute.ValidationState.IsNAVValid);
                // 450 knots are written as N followed by four digits padded with zeros: N0450.
                Assert.Equal("N0450", loaded.GetATCSpeed());
                // The flight level unit gives F and the level as given: 350 becomes F350.
                Assert.Equal("F350", loaded.GetATCFlightLevel());
                // The raw file shows the Knot member written as Knots, with Unit as the first
                // child of TrueAirSpeed, so the XML names differ from the C# names.
                Assert.Contains("<TrueAirSpeed><Unit>Knots</Unit>", File.ReadAllText(path));
            }
            finally { File.Delete(path); }
        }

        [Fact]
        public void FlightSpecificationCrossesTheWireUnderItsContractName()
        {
            // Mach 82 and a plain altitude of 1100 feed the ATC strings checked below, while Fuel
            // and ATCData exercise nested contracts.
            var spec = new EDTOFlightSpecification
            {
                Gufi = Guid.NewGuid(),
                Flightlevel = 1100,
                FilingFlightLevelUnit = EDTOFlightLevelUnit.PlainAltitude,
                Aircraft = new EDTOAircraft { TrueAirSpeed = new EDTOSpeed { Value = 82, Unit = SpeedUnit.Mach } },
                Fuel = new EDTOFuel { TaxiOutFuel = new EDTOWeight { Value = 200, Unit = WeightUnit.Kilogram }, RCFFuelDPDestPercentage = 90 },
                ATCData = new EDTOFlightATCData { ATCOtherItemFieldList = new EDTOATCOtherItemFieldList("RMK/TCAS DOF/240101") },
            };

            var loaded = RoundTrip(spec, out string xml);

            // The root element carries the contract name FlightSpecification rather than the class
            // name, and the XML text begins directly with it.
            Assert.StartsWith("<FlightSpecification ", xml);
            Assert.Equal(spec.Gufi, loaded.Gufi);
            Assert.Equal(90, loaded.Fuel.RCFFuelDPDestPercentage);
            // The other-item string is split at the space into two fields, and each field prints
            // back its own token after the round trip.
            Assert.Equal(new[] { "RMK/TCAS", "DOF/240101" }, loaded.ATCData.ATCOtherItemFieldList.ATCOtherItemFields.Select(f => f.ToString()));
            // A Mach value of 82 is written as M and three digits.
            Assert.Equal("M082", loaded.GetATCSpeed());
            // A plain altitude gives A plus the value: A1100.
            Assert.Equal("A1100", loaded.GetATCFlightLevel());
            // A standard metric level gives S plus the value, also after a round trip.
            Assert.Equal("S1100", RoundTrip(new EDTOFlightSpecification { Flightlevel = 1100, FilingFlightLevelUnit = EDTOFlightLevelUnit.StandardMetricLevel }, out _).GetATCFlightLevel());
            // Mach 0.82 also gives M082, so the fraction and the whole number 82 produce the same
            // code.
            Assert.Equal("M082", new EDTOFlightSpecification { Aircraft = new EDTOAircraft { TrueAirSpeed = new EDTOSpeed { Value = 0.82, Unit = SpeedUnit.Mach } } }.GetATCSpeed());
            // Only the original spec is changed here, not the loaded copy; 82 km/h is written as K
            // and four digits: K0082.
            spec.Aircraft.TrueAirSpeed.Unit = SpeedUnit.KilometersHour;
            Assert.Equal("K0082", spec.GetATCSpeed());
        }

        // ICAO item 10 codes are read into the equipment DTOs and written back.
        [Fact]
        public void AircraftEquipmentCodesAreReadAndWrittenBack()
        {
            var ssr = new EDTOSSREquipment();
            // SelectEquipments reads a code string into the surveillance selection; the same
            // object is changed again further down.
            ssr.SelectEquipments("SB1D1");
            var aircraft = new EDTOAircraft
            {
                AircraftATCInfo = new EDTOAircraftATCInfo
                {
                    AircraftEquipment = new EDTOAircraftEquipment
                    {
                        SurveillanceEquipment = ssr,
                        PerformanceBasedNavigation = new EDTOPerformanceBasedNavigationCapabilities("D1A1"),
                    },
                },
            };

            // Only the equipment of the restored aircraft is checked.
            var equipment = RoundTrip(aircraft, out _).AircraftATCInfo.AircraftEquipment;

            Assert.Equal("SB1D1", equipment.SurveillanceEquipment.ToString());
            // D1A1 comes back as A1D1, so the navigation codes are written in a fixed order, not
            // in the order given.
            Assert.Equal("A1D1", equipment.PerformanceBasedNavigation.ToString());
            // Selecting again on the original object replaces the earlier selection.
            ssr.SelectEquipments("NS");
            // With N among the codes only N is written, and S is dropped.
            Assert.Equal("N", ssr.ToString());
            // An unknown code is refused with ArgumentException.
            Assert.Throws<ArgumentException>(() => new EDTOPerformanceBasedNavigationCapabilities("Z9"));
            // A1 followed by a lone B is refused as well.
            Assert.Throws<ArgumentException>(() => new EDTOPerformanceBasedNavigationCapabilities("A1B"));
        }

        [Fact]
        public void FlightLogWithItsWaypointsRoundTrips()
        {
            // One destination waypoint and a taxi time in minutes are enough to reach both nested
            // lists and the time conversion.
            var log = new EDTOFlightLog
            {
                FlightTimes = new EDTOFlightTimes { TaxiTime = new EDTOTime { Value = 12, Unit = TimeUnit.Minutes } },
                PathwayData = new EDTOPathwayData
                {
                    DestinationData = new List<EDTODataPoint>
                    {
                        new EDTODataPoint { WaypointData = new EDTOWaypointData { WaypointId = "NATOR", WaypointName = "Nator", Latitude = 47.1, Longitude = 8.2 } },
                    },
                },
            };

            var loaded = RoundTrip(log, out _);

            var waypoint = loaded.PathwayData.DestinationData.Single().WaypointData;
            // A waypoint prints as its identifier followed by its name in parentheses.
            Assert.Equal("NATOR (Nator)", waypoint.ToString());
            Assert.Equal(47.1, waypoint.Latitude);
            // AsTimeSpan turns Value 12 with unit Minutes into twelve minutes.
            Assert.Equal(TimeSpan.FromMinutes(12), loaded.FlightTimes.TaxiTime.AsTimeSpan());
        }

        [Fact]
        public void LoadsCrewAndUserRoundTrip()
        {
            // The compartment lists are created empty, and their SectionLoads collections already
            // exist, because items are added to them below without assigning them.
            var draft = new DTOFlightDraft
            {
                PaxCompartmentList = new EDTOPaxCompartmentList(),
                CargoCompartmentList = new EDTOCargoCompartmentList(),
                Crew = new EDTOCrewCompartmentList(),
                User = new EDTOUser { UserName = "dispatch", Account = new EDTOAccount { AccountICAO = "ABC" } },
            };
            draft.PaxCompartmentList.SectionLoads.Add(new EDTOPaxSectionLoad { SectionIdentifier = "OA", PaxLoad = new EDTOPaxLoad { NumberOfMales = 20, NumberOfFemales = 18, NumberOfChildren = 3, NumberOfInfants = 1 } });
            draft.CargoCompartmentList.SectionLoads.Add(new EDTOCargoSectionLoad { SectionIdentifier = "H1", CargoLoad = new EDTOWeight { Value = 1.5, Unit = WeightUnit.Tonnes } });
            var section = new EDTOCrewSectionLoad { SectionIdentifier = "COCKPIT" };
            // A new crew section likewise comes with a CrewMembers list to add to.
            section.CrewMembers.Add(new EDTOCrewMember { Fullname = "A. Pilot", CrewTypeEnumString = "Captain" });
            draft.Crew.SectionLoads.Add(section);

            var loaded = RoundTrip(draft, out _);

            // The total counts every group, infants included: 20 + 18 + 3 + 1 = 42.
            Assert.Equal(42, loaded.PaxCompartmentList.SectionLoads.Single().PaxLoad.TotalPaxLoad);
            Assert.Equal(1.5, loaded.CargoCompartmentList.SectionLoads.Single().CargoLoad.Value);
            Assert.Equal("A. Pilot", loaded.Crew.SectionLoads.Single().CrewMembers.Single().Fullname);
            Assert.Equal("ABC", loaded.User.Account.AccountICAO);
        }

        // Weights go to and from 055's mass type with their unit.
        [Fact]
        public void WeightsConvertToAndFromTheMassUnits()
        {
            // Built from a mass in pounds, the weight keeps the Pound unit and the value 1000
            // instead of converting.
            var fromPounds = new EDTOWeight(ASMass.Create(1000, new Pound()));
            Assert.Equal(WeightUnit.Pound, fromPounds.Unit);
            Assert.Equal(1000, fromPounds.Value);
            // ToASMass goes back to a mass in the same unit.
            Assert.IsType<Pound>(fromPounds.ToASMass().Unit);

            var tonnes = new EDTOWeight { Value = 2, Unit = WeightUnit.Tonnes };
            Assert.IsType<Tonne>(tonnes.ToASMass().Unit);
            // 2 tonnes are 2000 kg, and each kilogram counts as 2.20462234 pounds, giving
            // 4409.24468, compared to nine decimals.
            Assert.Equal(2 * 1000 * 2.20462234, tonnes.GetWeightInPound(), 9);
            // 100 kg give 220.462234 pounds by the same factor.
            Assert.Equal(220.462234, new EDTOWeight { Value = 100, Unit = WeightUnit.Kilogram }.GetWeightInPound(), 9);
            // A TimeUnit value outside the defined members gives TimeSpan.MinValue instead of an
            // exception.
            Assert.Equal(TimeSpan.MinValue, new EDTOTime { Value = 1, Unit = (TimeUnit)99 }.AsTimeSpan());
        }

        [Fact]
        public void DraftStatusesHaveTheirTexts()
        {
            // The texts are for display: InProgress and PermitMissing become separate words with
            // only the first one capitalized.
            Assert.Equal("Ready", DTOFlightDraft.GetDraftFlightStatusAsString(DraftFlightStatus.Ready));
            Assert.Equal("In progress", DTOFlightDraft.GetDraftFlightStatusAsString(DraftFlightStatus.InProgress));
            Assert.Equal("Permit missing", DTOFlightDraft.GetDraftFlightStatusAsString(DraftFlightStatus.PermitMissing));
        }

        [Fact]
        public void EscapeRoutingContractDescribesItsFourOperations()
        {
            // GetContract reads the service contract from the interface's attributes by
            // reflection, without hosting a service.
            var contract = ContractDescription.GetContract(typeof(IEscapeRoutingService));

            Assert.Equal("SelnoTix.EscapeRouting.Service.DataContracts", contract.Namespace);
            // Names are sorted before comparing, so the declaration order does not matter, but
            // there must be exactly these four.
            Assert.Equal(new[] { "Alive", "EscapeRoutingAndDriftDown", "GetEscapeRouting", "SetEscapeRoutingParms" },
                contract.Operations.Select(o => o.Name).OrderBy(n => n));
        }

        [Fact]
        public void DriftDownRequestAndResponseRoundTrip()
        {
            // The request nests override parameters, one decompression step and one escape
            // airport, so each nested list and enum is serialized.
            var request = new EscapeRoutingAndDriftDownRequest
            {
                OverrideParameters = new CalcParms { Type = CalcType.Combined, Method = DriftDownMethod.Two, IsDepressMandatory = DepressMandatory.True },
                DecompressionProfile = new DecompressionProfile { Steps = new List<Step> { new Step { Altitude = 10000, ElapsedTime = new EDTOTime { Value = 4, Unit = TimeUnit.Minutes } } } },
                EscapeAirports = new List<EscapeAndDriftdownAirport> { new EscapeAndDriftdownAirport { Airport = new EDTOAirport { Identifier = "LSZH" }, Applicability = Applicability.Both } },
            };

            var loaded = RoundTrip(request, out string xml);

            // The Combined enum member is written to the XML as its name.
            Assert.Contains("<Type>Combined</Type>", xml);
            Assert.Equal(DriftDownMethod.Two, loaded.OverrideParameters.Method);
            Assert.Equal(10000, loaded.DecompressionProfile.Steps.Single().Altitude);
            Assert.Equal("LSZH", loaded.EscapeAirports.Single().Airport.Identifier);

            // The response weight has no unit set, so only its value is checked after the round
            // trip.
            var response = RoundTrip(new EscapeRoutingResponse { IsValid = false, Error = "E1", MaxTakeOffWeight = new EDTOWeight { Value = 70000 } }, out _);
            Assert.False(response.IsValid);
            Assert.Equal(70000, response.MaxTakeOffWeight.Value);
        }
    }
}
