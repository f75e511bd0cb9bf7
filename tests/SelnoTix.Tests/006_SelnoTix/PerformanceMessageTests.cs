/*
 * Round-trips the performance service's messages through XmlSerializer and checks both the written
 * XML and the objects read back. The XML checks cover element names, namespaces, attributes and
 * omitted optional members. Hand-written response XML is then deserialized as well. Calculation
 * request roots and their direct members use one namespace, while some nested types, such as the
 * takeoff request's children and the UI messages, use the other, so every lookup names its
 * namespace. No service is called; only the serialization mapping of the message types is
 * exercised.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Linq;
using System.Xml.Serialization;
using SelnoTix.AlneRen;
using SelnoTix.UIWrapperService.DataContracts;
using Xunit;

namespace SelnoTix.Tests.PerformanceMessages
{
    public class PerformanceMessageTests
    {
        /// <summary>
        /// Elements are looked up as namespace plus local name, so the wrong namespace makes
        /// Element return null and the assert fails.
        /// </summary>
        private static readonly XNamespace Fpc = "https://fpcws.garnerix.aero/Schemas/AllaNor";
        private static readonly XNamespace Perf = "https://perfws.vendor.example/Schemas/AllaNor";
        /// <summary>
        /// A fixed timestamp lets the DTS value read back be compared for equality.
        /// </summary>
        private static readonly DateTime Sent = new DateTime(2026, 3, 1, 10, 30, 0);

        /// <summary>
        /// Serializes to one string, then parses that string into xml for structural checks and
        /// deserializes the same string into a new object, so each test sees both directions of the
        /// mapping.
        /// </summary>
        private static T RoundTrip<T>(T message, out XElement xml)
        {
            var serializer = new XmlSerializer(typeof(T));
            var writer = new StringWriter();
            serializer.Serialize(writer, message);
            xml = XElement.Parse(writer.ToString());
            return (T)serializer.Deserialize(new StringReader(writer.ToString()));
        }

        /// <summary>
        /// The ElapsedTime enum value is written as "Elapsed Time", with a space, so the enum's XML
        /// names differ from its C# names.
        /// </summary>
        private static UnitsTypeUnit[] Units() => new[]
        {
            new UnitsTypeUnit { Type = UnitsTypeUnitType.Weight, Value = "KG" },
            new UnitsTypeUnit { Type = UnitsTypeUnitType.ElapsedTime, Value = "T" },
        };

        [Fact]
        public void TakeoffAndLandingRequestsCarryTheirUnitsAndAirports()
        {
            var takeoff = new AllaNorTCalcIn
            {
                AirlineCode = "ABC", AircraftType = "B738", SpecVer = "3", DTS = Sent,
                Takeoff = new TakeoffRequestType { Units = Units(), Runway = "25C", OAT = 18, OATSpecified = true, WindDir = 250, QNH = "1013" },
            };
            // Takeoff is in the calculation namespace, but its Units, OAT and other members are in
            // the second namespace.
            var loaded = RoundTrip(takeoff, out XElement xml);

            Assert.Equal(Fpc + "AllaNorTCalcIn", xml.Name);
            var takeoffXml = xml.Element(Fpc + "Takeoff");
            // Unit order is kept, and each unit's kind is an attribute while its value is the
            // element text.
            Assert.Equal(new[] { "Weight=KG", "Elapsed Time=T" },
                takeoffXml.Element(Perf + "Units").Elements(Perf + "Unit").Select(u => u.Attribute("Type").Value + "=" + u.Value));
            Assert.Equal("18", takeoffXml.Element(Perf + "OAT").Value);
            // The WindDir of 250 is not written, while OAT, with OATSpecified set to true, is.
            Assert.Null(takeoffXml.Element(Perf + "WindDir"));
            Assert.Equal("25C", loaded.Takeoff.Runway);
            Assert.Equal(UnitsTypeUnitType.ElapsedTime, loaded.Takeoff.Units[1].Type);

            var landing = new AllaNorLCalcIn
            {
                ApCodeDest = "KJFK", Mode = "2",
                Landing = new LandingRequestType { ApCodes = new[] { new ApTypeRequestType { ApCode = "KJFK", mode = ApTypeRequestTypeMode.Dest }, new ApTypeRequestType { ApCode = "KEWR", mode = ApTypeRequestTypeMode.LandAlt1 } } },
            };
            // The landing request's airports stay in the calculation namespace, and each airport's
            // role enum is written as an attribute named "mode".
            var loadedLanding = RoundTrip(landing, out xml);

            Assert.Equal("LandAlt1", xml.Element(Fpc + "Landing").Element(Fpc + "ApCodes").Elements(Fpc + "ApCode").Last().Attribute("mode").Value);
            // ApCodes keeps its order, KJFK then KEWR, after reading.
            Assert.Equal(new[] { "KJFK", "KEWR" }, loadedLanding.Landing.ApCodes.Select(a => a.ApCode));
        }

        [Fact]
        public void RunwayAnalysisRequestStatesItsModeAsAnAttribute()
        {
            // Mode and RequestID are attributes of the root element; ED is plain text, while DTS
            // is a DateTime.
            var request = new AllaNorARIn { Mode = AllaNorARInMode.L, ApCode = "LSZH", WindDir = 270, WindSpeed = 12, ED = "20260301", RequestID = "7", DTS = Sent };

            var loaded = RoundTrip(request, out XElement xml);

            Assert.Equal("L", xml.Attribute("Mode").Value);
            Assert.Equal("7", xml.Attribute("RequestID").Value);
            Assert.Equal("LSZH", xml.Element(Fpc + "ApCode").Value);
            Assert.Equal(12, loaded.WindSpeed);
            // DTS comes back equal to the value set, so the round trip keeps the timestamp
            // unchanged.
            Assert.Equal(Sent, loaded.DTS);
        }

        [Fact]
        public void EnrouteCalculationCarriesProfileAirportsAndWaypoints()
        {
            var request = new AllaNorECalcIn
            {
                Type = AllaNorECalcInType.TA,
                EnrouteCalc = new EnrouteCalcType
                {
                    MFPTOW = 70000,
                    DepressProfile = new DepressProfileType { PaxOxygenSystemTotalMinutes = "12", Steps = new[] { new StepType(), new StepType() } },
                    SuitableApts = new[] { new SuitableAptType { ApCode = "LIRF", Applicability = SuitableAptTypeApplicability.Depress, Preferred = true, Exceptions = new[] { new ExceptionsTypeException() } } },
                    Routing = new RoutingRequestType(),
                    ETOPS = new ETOPSType(),
                },
            };

            // Arrays are written as a wrapper element with one child per item, so two StepType
            // entries become two Step elements under Steps, and Applicability is an attribute of
            // SuitableApt.
            var loaded = RoundTrip(request, out XElement xml);

            var calc = xml.Element(Fpc + "EnrouteCalc");
            Assert.Equal("TA", xml.Attribute("Type").Value);
            Assert.Equal(2, calc.Element(Fpc + "DepressProfile").Element(Fpc + "Steps").Elements(Fpc + "Step").Count());
            Assert.Equal("Depress", calc.Element(Fpc + "SuitableApts").Element(Fpc + "SuitableApt").Attribute("Applicability").Value);
            Assert.Equal("LIRF", loaded.EnrouteCalc.SuitableApts.Single().ApCode);
            // The single empty exception entry comes back as a one-element array rather than
            // vanishing.
            Assert.Single(loaded.EnrouteCalc.SuitableApts.Single().Exceptions);

            // Each MELs string is written as a MEL child, and an empty EnrouteParms object is read
            // back as a non-null object.
            var parms = RoundTrip(new AllaNorEParmsIn { ApCodeOrigin = "LSZH", MELs = new[] { "21-1" }, EnrouteParms = new EnrouteParmsType() }, out xml);
            Assert.Equal("21-1", xml.Element(Fpc + "MELs").Element(Fpc + "MEL").Value);
            Assert.NotNull(parms.EnrouteParms);

            // A type that is not a whole message can also be round-tripped on its own; the
            // negative temperature comes back unchanged.
            var waypoint = RoundTrip(new WaypointRequestType { WpID = "NATOR", Speed = 450, WindTemps = new[] { new WindTempType { Temp = -50, Alt = WindTempTypeAlt.Item3000 } } }, out xml);
            Assert.Equal(-50, waypoint.WindTemps.Single().Temp);
        }

        [Fact]
        public void ReleaseDataNamesEachAirportByItsRole()
        {
            var release = new AllaNorRlsDataIn
            {
                ReleaseID = "R1", MTOW = 79000, OEW = 41000, OEWSpecified = true,
                ApCodesRls = new[] { new ApCodeRlsType { Type = ApCodeRlsTypeType.Takeoff, Value = "LSZH" }, new ApCodeRlsType { Type = ApCodeRlsTypeType.LandDestAlt1, Value = "LFSB" } },
            };

            // Each release airport's role is its Type attribute and its code is the element text,
            // in the given order.
            var loaded = RoundTrip(release, out XElement xml);

            Assert.Equal(new[] { "Takeoff:LSZH", "LandDestAlt1:LFSB" },
                xml.Element(Fpc + "ApCodesRls").Elements(Fpc + "ApCodeRls").Select(a => a.Attribute("Type").Value + ":" + a.Value));
            // OEW is written because OEWSpecified is true; OewArm has no element because nothing
            // was set for it.
            Assert.Equal("41000", xml.Element(Fpc + "OEW").Value);
            Assert.Null(xml.Element(Fpc + "OewArm"));
            Assert.Equal(ApCodeRlsTypeType.LandDestAlt1, loaded.ApCodesRls[1].Type);

            var sent = RoundTrip(new AllaNorRlsSentIn { ReleaseID = "R1", FlightNum = "ABC1" }, out xml);
            Assert.Equal("R1", xml.Element(Fpc + "ReleaseID").Value);
            Assert.Equal("ABC1", sent.FlightNum);
        }

        [Fact]
        public void SessionAndReportMessages()
        {
            // The session start message is a root in the calculation namespace, with Product
            // written as an attribute.
            RoundTrip(new AllaNorInitIn { SpecVer = "3", Product = "PPS" }, out XElement xml);
            Assert.Equal(Fpc + "AllaNorInitIn", xml.Name);
            Assert.Equal("PPS", xml.Attribute("Product").Value);

            var report = RoundTrip(new AllaNorRetrieveReportIn { ReleaseID = "R9", Username = "dispatch" }, out xml);
            Assert.Equal("R9", report.ReleaseID);
            Assert.Equal("dispatch", xml.Element(Fpc + "Username").Value);
        }

        // The message that 108's translator fills for the performance UI.
        [Fact]
        public void InteractiveUiMessagesUseThePerformanceServiceNamespace()
        {
            // The UI message's root is in the second namespace, and its takeoff, enroute and
            // landing parts follow it there.
            var ui = new AllaNorUIIn
            {
                AppCenterLeft = "100", AircraftID = "HBABC", DTS = Sent,
                TakeoffUI = new TakeoffUIType { Units = Units(), OatLastReport = 21, OatLastReportSpecified = true },
                EnrouteUI = new EnrouteParmsType(),
                LandingUI = new LandingUIType { ApCodesUI = new[] { new ApTypeUIRequestType { ApCode = "LFPG", mode = ApTypeUIRequestTypeMode.Dest, QNHLastReport = "1009" } } },
            };

            var loaded = RoundTrip(ui, out XElement xml);

            Assert.Equal(Perf + "AllaNorUIIn", xml.Name);
            // OatLastReport is written because OatLastReportSpecified is true.
            Assert.Equal("21", xml.Element(Perf + "TakeoffUI").Element(Perf + "OatLastReport").Value);
            Assert.Equal("LFPG", xml.Element(Perf + "LandingUI").Element(Perf + "ApCodesUI").Element(Perf + "ApCodeUI").Element(Perf + "ApCode").Value);
            // An empty EnrouteParmsType is still written as an element.
            Assert.NotNull(xml.Element(Perf + "EnrouteUI"));
            Assert.Equal("1009", loaded.LandingUI.ApCodesUI.Single().QNHLastReport);

            // AllaNorCalcIn wraps one calculation request: the wrapper element is in the UI
            // namespace while the wrapped request's members keep the calculation namespace, and
            // the alternatives left unset stay null after reading.
            var calc = RoundTrip(new AllaNorCalcIn { AllaNorTCalcIn = new AllaNorTCalcIn { AirlineCode = "ABC" } }, out xml);
            Assert.Equal("ABC", xml.Element(Perf + "AllaNorTCalcIn").Element(Fpc + "AirlineCode").Value);
            Assert.Equal("ABC", calc.AllaNorTCalcIn.AirlineCode);
            Assert.Null(calc.AllaNorLCalcIn);
        }

        [Fact]
        public void ResponsesAreReadFromTheServiceXml()
        {
            // This response is written by hand with the calculation namespace as the default, so
            // every child element, Units included, is in that namespace.
            string takeoffXml = "<Takeoff xmlns=\"https://fpcws.garnerix.aero/Schemas/AllaNor\">" +
                                "<Units><Unit Type=\"Weight\">LB</Unit></Units><SolutionID>4</SolutionID><Runway>16</Runway><MRTW>172000</MRTW>" +
                                "<SwitchMsgs><SwitchMsg>Flaps 5</SwitchMsg></SwitchMsgs></Takeoff>";
            // Response types are not serialization roots, so the XmlRootAttribute supplies the
            // root name and namespace the serializer must match; without it, this element would
            // not be accepted.
            var takeoff = (TakeoffResponseType)new XmlSerializer(typeof(TakeoffResponseType), new XmlRootAttribute("Takeoff") { Namespace = Fpc.NamespaceName }).Deserialize(new StringReader(takeoffXml));

            Assert.Equal(172000, takeoff.MRTW);
            Assert.Equal("LB", takeoff.Units.Single().Value);
            Assert.Equal(UnitsTypeUnitType.Weight, takeoff.Units.Single().Type);
            // The SwitchMsgs wrapper with its SwitchMsg children is read as a string array.
            Assert.Equal("Flaps 5", takeoff.SwitchMsgs.Single());

            string segmentXml = "<Segment xmlns=\"https://fpcws.garnerix.aero/Schemas/AllaNor\"><SegStart/><SegEnd/>" +
                                "<DiversionApts><DiversionApt Preferred=\"true\"><ApCode>BIKF</ApCode><Routing/></DiversionApt></DiversionApts></Segment>";
            // Empty elements such as SegStart and Routing still give non-null objects, and the
            // Preferred attribute text "true" is read as a bool.
            var segment = (SegmentResponseType)new XmlSerializer(typeof(SegmentResponseType), new XmlRootAttribute("Segment") { Namespace = Fpc.NamespaceName }).Deserialize(new StringReader(segmentXml));

            Assert.NotNull(segment.SegStart);
            Assert.True(segment.DiversionApts.Single().Preferred);
            Assert.Equal("BIKF", segment.DiversionApts.Single().ApCode);
            Assert.NotNull(segment.DiversionApts.Single().Routing);
        }
    }
}
