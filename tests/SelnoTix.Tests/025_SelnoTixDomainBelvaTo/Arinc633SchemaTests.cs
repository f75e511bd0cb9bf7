/*
 * Builds a FlightPlan that reaches many nested ARINC 633 schema types and writes it with
 * XmlSerialization in the ARINC 633 namespace. The result is checked twice. As raw XML through
 * LINQ to XML, it pins element names, attribute placement and number text. As an object read back
 * with ObjectFromXml, it shows that choice arrays, unit enums and text arrays come back intact.
 * Two helpers build the airport and weight shapes that repeat.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using SelnoTix.Domain.BelvaTo;
using SelnoTix.Utility.TormeLix;
using Xunit;
using ArincChoice = SelnoTix.Domain.BelvaTo.ItemsChoiceType;

namespace SelnoTix.Tests.Arinc633
{
    public class Arinc633SchemaTests
    {
        /// <summary>
        /// Element lookups below must be qualified with this namespace. An unqualified name would
        /// not match the written elements, and Element would return null.
        /// </summary>
        private static readonly XNamespace Ns = MArinc633Adapter.Arinc633NameSpace;

        /// <summary>
        /// Items and ItemsElementName are parallel arrays: the enum at each index tells the
        /// serializer which element name to use for the value at that index. They must keep the
        /// same length and order. A null code, as in the LSZH arrival, writes no element.
        /// </summary>
        private static AirportIdentificationType Airport(string function, string icao, string iata) => new AirportIdentificationType
        {
            airportFunction = function,
            Items = new[] { icao, iata },
            ItemsElementName = new[] { ArincChoice.AirportICAOCode, ArincChoice.AirportIATACode },
        };

        /// <summary>
        /// The invariant culture keeps a dot as the decimal separator under any machine locale.
        /// Kilograms(5400) yields the text "5400".
        /// </summary>
        private static WeightType Kilograms(float value) =>
            new WeightType { Value = new WeightTypeValue { unit = weightUnitType.kg, Text = new[] { value.ToString(System.Globalization.CultureInfo.InvariantCulture) } } };

        // The schema classes written and read as the adapters do it (057's XmlSerialization in the ARINC 633 namespace).
        [Fact]
        public void FlightPlanWritesAndReadsItsArinc633Elements()
        {
            // Each branch is filled only as far as needed to reach a value asserted below. The
            // dates are fixed so the written text does not depend on the clock.
            var plan = new FlightPlan
            {
                flightPlanId = "FP1",
                M633Header = new M633Header { versionNumber = "2", timestamp = new DateTime(2026, 5, 1, 6, 0, 0, DateTimeKind.Utc) },
                M633SupplementaryHeader = new M633SupplementaryHeader
                {
                    Flight = new FlightType
                    {
                        flightOriginDate = new DateTime(2026, 5, 1),
                        FlightIdentification = new FlightIdentificationType { Items = new object[] { "ABC123" } },
                        DepartureAirport = Airport("DepartureAirport", "EDDF", "FRA"),
                        ArrivalAirport = Airport("ArrivalAirport", "LSZH", null),
                    },
                    Aircraft = new AircraftType { aircraftRegistration = "HBABC", AircraftModel = new AircraftTypeAircraftModel { AircraftICAOType = "A320" } },
                },
                FlightPlanHeader = new FlightPlanHeader
                {
                    RouteInformation = new RouteInformation
                    {
                        routeName = "FRAZRH1",
                        RouteDescription = "ANEKI Y163 NATOR",
                        GroundDistance = new DistanceType { Value = new DistanceTypeValue { unit = distanceUnitType.NM, Value = 155 } },
                        CruiseProcedure = new SpeedProcedureType { procedure = "CI30", CostIndex = new CostIndexType { Value = "30" } },
                    },
                },
                Waypoints = new Waypoints
                {
                    Waypoint = new[]
                    {
                        new WaypointType
                        {
                            // DirectionTypeValueType.@true is an escaped keyword used as an enum
                            // member. The assertions below expect it written as the attribute
                            // value "true".
                            waypointId = "ANEKI",
                            Coordinates = new WaypointTypeCoordinates { latitude = 49.9f, longitude = 8.1f },
                            Altitude = new AltitudeBasicType { EstimatedAltitude = new AltitudeType { Value = new AltitudeTypeValue { unit = altitudeUnitType.ft100, Text = new[] { "350" } } } },
                            SegmentWind = new WindType { Speed = new SpeedType { Value = new SpeedTypeValue { Text = new[] { "45" } } } },
                            FuelOnBoard = new WaypointTypeFuelOnBoard { EstimatedWeight = Kilograms(5400) },
                            Tracks = new Tracks { OutboundTrack = new[] { new DirectionType { Value = new DirectionTypeValue { type = DirectionTypeValueType.@true, Text = new[] { "172" } } } } },
                        },
                    },
                },
                AlternateRoutes = new[] { new AlternateRoute { Status = "primary", Airport = Airport("AlternateAirport", "LFSB", "BSL") } },
                Remarks = new[] { new RemarksTypeRemark { remarkType = "Dispatch", Paragraph = new[] { new TextTypeParagraph { sequence = "1", Text = "Check NOTAM" } } } },
            };

            // The same string is both parsed for name checks and deserialized. A fault in writing
            // or in reading therefore shows in its own group of assertions.
            string xml = XmlSerialization.ObjectToXml(plan, Encoding.UTF8, MArinc633Adapter.Arinc633NameSpace);
            var root = XElement.Parse(xml);
            var loaded = XmlSerialization.ObjectFromXml<FlightPlan>(xml, MArinc633Adapter.Arinc633NameSpace);

            // The qualified root name shows the namespace argument reached the serializer.
            Assert.Equal(Ns + "FlightPlan", root.Name);
            var departure = root.Element(Ns + "M633SupplementaryHeader").Element(Ns + "Flight").Element(Ns + "DepartureAirport");
            Assert.Equal("EDDF", departure.Element(Ns + "AirportICAOCode").Value);
            Assert.Equal("FRA", departure.Element(Ns + "AirportIATACode").Value);
            var waypoint = root.Element(Ns + "Waypoints").Element(Ns + "Waypoint");
            // The float 49.9f must come out as "49.9", not as a longer binary expansion.
            Assert.Equal("49.9", waypoint.Element(Ns + "Coordinates").Attribute("latitude").Value);
            Assert.Equal("5400", waypoint.Element(Ns + "FuelOnBoard").Element(Ns + "EstimatedWeight").Element(Ns + "Value").Value);
            Assert.Equal("true", waypoint.Element(Ns + "Tracks").Element(Ns + "OutboundTrack").Element(Ns + "Value").Attribute("type").Value);
            // A numeric Value property (155) is written as plain element text.
            Assert.Equal("155", root.Element(Ns + "FlightPlanHeader").Element(Ns + "RouteInformation").Element(Ns + "GroundDistance").Element(Ns + "Value").Value);

            // Single() holds only because the null IATA code added no item on reading back.
            Assert.Equal("LSZH", loaded.M633SupplementaryHeader.Flight.ArrivalAirport.Items.Single());
            // Items here is an object[] without ItemsElementName, and it still reads back as the
            // string it held.
            Assert.Equal("ABC123", loaded.M633SupplementaryHeader.Flight.FlightIdentification.Items.Single());
            Assert.Equal("A320", loaded.M633SupplementaryHeader.Aircraft.AircraftModel.AircraftICAOType);
            Assert.Equal("30", loaded.FlightPlanHeader.RouteInformation.CruiseProcedure.CostIndex.Value);
            Assert.Equal("350", loaded.Waypoints.Waypoint.Single().Altitude.EstimatedAltitude.Value.Text.Single());
            Assert.Equal(altitudeUnitType.ft100, loaded.Waypoints.Waypoint.Single().Altitude.EstimatedAltitude.Value.unit);
            // Index 0 is the ICAO code because the helper lists AirportICAOCode first.
            Assert.Equal("LFSB", loaded.AlternateRoutes.Single().Airport.Items[0]);
            Assert.Equal("Check NOTAM", loaded.Remarks.Single().Paragraph.Single().Text);
        }
    }
}
