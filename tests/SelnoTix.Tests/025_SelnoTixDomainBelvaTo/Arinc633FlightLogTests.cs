using System;
using System.Text;
using System.Xml.Linq;
using SelnoTix.Domain.BelvaTo;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.Arinc633
{
    /// <summary>025's ARINC 633 export of a calculated flight (036's flight log) and its reading.</summary>
    [Collection(Installation.Collection)]
    public class Arinc633FlightLogTests
    {
        private static readonly XNamespace Ns = MArinc633Adapter.Arinc633NameSpace;

        // The flight log of a calculated flight EDDF-EDDM as an ARINC 633 plan that the schema check accepts, with
        // the schema's location on the root and no xsd namespace.
        [Fact]
        public void ACalculatedFlightAsArinc633()
        {
            using (var installed = new InstalledFlight())
            {
                string xml = (string)MArinc633Manager.Instance.CreateFlightPlan(CalculatedFlight.Calculate(installed));
                var root = XElement.Parse(xml);

                Assert.Equal(MArinc633Adapter.Arinc633SchemaLocation, root.Attribute(XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance") + "schemaLocation").Value);
                Assert.Null(root.Attribute(XNamespace.Xmlns + "xsd"));
                var flight = root.Element(Ns + "M633SupplementaryHeader").Element(Ns + "Flight");
                Assert.Equal("EDDF", flight.Element(Ns + "DepartureAirport").Element(Ns + "AirportICAOCode").Value);
                Assert.Equal("MUC", flight.Element(Ns + "ArrivalAirport").Element(Ns + "AirportIATACode").Value);
                Assert.Equal("OYKAA", root.Element(Ns + "M633SupplementaryHeader").Element(Ns + "Aircraft").Attribute("aircraftRegistration").Value);
                Assert.Equal("SKY123", root.Element(Ns + "FlightInfo").Attribute("aTCCallsign").Value);
                var routeInformation = root.Element(Ns + "FlightPlanHeader").Element(Ns + "RouteInformation");
                Assert.Equal("FFM UL975 MIQ", routeInformation.Element(Ns + "RouteDescription").Value);
                Assert.Equal("CLB250", routeInformation.Element(Ns + "ClimbProcedure").Attribute("procedure").Value);
                Assert.Equal("166", routeInformation.Element(Ns + "GroundDistance").Element(Ns + "Value").Value);
                Assert.Equal("ED", root.Element(Ns + "Waypoints").Element(Ns + "Waypoint").Attribute("countryICAOCode").Value);
                Assert.True(MArinc633Manager.Instance.ValidateFlightPlan(xml));
            }
        }

        // A plan read back; a main log embedded as Base64 comes out as text in the code page it names.
        [Fact]
        public void APlanIsReadWithItsMainLogDecoded()
        {
            string mainLog = "@@ATC;FFM UL975 MIQ\r\n@@CAPT;Jørgen";
            string xml = "<FlightPlan xmlns=\"" + MArinc633Adapter.Arinc633NameSpace + "\" flightPlanId=\"FP7\"><FlightInfo aTCCallsign=\"SKY123\"/>" +
                "<Mainlog Representation=\"Base64\" EncodingCodePage=\"1252\">" + Convert.ToBase64String(Encoding.GetEncoding(1252).GetBytes(mainLog)) + "</Mainlog></FlightPlan>";

            var plan = (FlightPlan)new MArinc633V1FlightPlanAdapter().DataFomXml(xml);

            Assert.Equal("FP7", plan.flightPlanId);
            Assert.Equal("SKY123", plan.FlightInfo.aTCCallsign);
            Assert.Equal(mainLog, plan.Any.InnerText);
        }

        // A plan read back whose extra element is a container keeps the elements inside it.
        [Fact]
        public void APlansExtraContainerKeepsItsElements()
        {
            string xml = "<FlightPlan xmlns=\"" + MArinc633Adapter.Arinc633NameSpace + "\" flightPlanId=\"FP8\"><ASData><PPSVersion>8.0</PPSVersion></ASData></FlightPlan>";

            var plan = (FlightPlan)new MArinc633V1FlightPlanAdapter().DataFomXml(xml);

            Assert.Equal("8.0", plan.Any["PPSVersion", MArinc633Adapter.Arinc633NameSpace].InnerText);
        }
    }
}
