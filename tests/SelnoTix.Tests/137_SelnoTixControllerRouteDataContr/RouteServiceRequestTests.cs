/*
 * Tests how RouteRequestFactory and AircraftEquipmentHelper turn a flight and an aircraft's ATC
 * info into a RoutesRequest. The aircraft's item 10 equipment letters, SSR letters and item 18
 * entries are decoded into boolean capability sets. A shared builder creates the aircraft. Each
 * test then checks one decoding rule or the whole request, including its JSON form.
 */
using System;
using System.Collections.Generic;
using Moq;
using Newtonsoft.Json.Linq;
using SelnoTix.Controller.RouteDataController.RouteService;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.RoutesFetcher.Client;
using SelnoTix.Utility.ASUnits.ASMass;
using Newtonsoft.Json;
using Xunit;

namespace SelnoTix.Tests.RouteDataController
{
    /// <summary>
    /// The request of the route service routes: the flight and the aircraft's item 10/18 equipment as the
    /// routes-fetcher client's request objects, and the rules of the equipment codes.
    /// </summary>
    public class RouteServiceRequestTests
    {
        /// <summary>
        /// Builds an aircraft with a heavy wake category. Each otherInfo entry is read as
        /// "Information=Title".
        /// </summary>
        internal static EAircraft Aircraft(string equipment, string ssr, params string[] otherInfo)
        {
            var info = new EAircraftATCInfo { Equipment = equipment, SSR = ssr, WakeTurbulenceCategory = "H", OtherInfo = new List<IEATCOtherInfo>() };
            foreach (string item in otherInfo)
            {
                // For "CODE/=3C65AB" the Information is "CODE/" and the Title is "3C65AB". An
                // entry without '=' such as "PBN/A1B1D1S2" keeps the whole text with a null Title,
                // and any text after a second '=' is dropped.
                info.OtherInfo.Add(new EATCOtherInfo { Information = item.Split('=')[0], Title = item.Contains("=") ? item.Split('=')[1] : null });
            }
            // The request takes the type's ICAOId "B738" as TypeOfAircraft and the tail number as
            // Registration, not Name.
            return new EAircraft { Name = "B737", TailNumber = "OY-KAA", Type = new EAircraftType { ICAOId = "B738" }, ATCInfo = info, RouteType = "" };
        }

        /// <summary>
        /// A LINQ-to-Moq flight rules object whose only set member is ShortName.
        /// </summary>
        private static IEFlightRules Rules(string shortName) => Mock.Of<IEFlightRules>(r => r.ShortName == shortName);

        // The request carries the city pair, the aircraft and its equipment, the flight's rules, type and levels.
        [Fact]
        public void FlightAndAircraftEquipmentBecomeTheRoutesRequest()
        {
            // Type of flight "N" is expected to map to FlightType.NotScheduled.
            var spec = Mock.Of<IEFlightSpecification>(s => s.ATCTypeOfFlight == Mock.Of<IEATCTypeOfFlight>(t => t.ShortDescription == "N"));
            // S, D, G, I, R, W and Y give the standard, VHF, GNSS, PBN, RVSM and 8.33 flags. T is
            // absent, so Tacan stays false. The SSR letters L and B1 give Mode S enhanced
            // surveillance with extended squitter and ADS-B 1090 out.
            var aircraft = Aircraft("SDGIRWY", "LB1", "PBN/A1B1D1S2", "CODE/=3C65AB", "OPR/=SXS");
            RoutesRequest request = RouteRequestFactory.CreateRequest("EDDF", "EDDM", 350, new DateTime(2024, 3, 1, 12, 0, 0), aircraft,
                ASMass.Create<Kilogram>(70000.5), Rules("Y"), spec);

            Assert.Equal("EDDF", request.DepartureAirport.Icao);
            Assert.Equal("EDDM", request.DestinationAirport.Icao);
            Assert.Equal("B738", request.Aircraft.TypeOfAircraft);
            Assert.Equal("OY-KAA", request.Aircraft.Registration);
            // Address and operator come from the Title of the CODE/ and OPR/ entries.
            Assert.Equal("3C65AB", request.Aircraft.Address);
            Assert.Equal("SXS", request.Aircraft.OperatorIdentifier);
            // The mass is rounded to whole kilograms, so 70000.5 becomes 70001.
            Assert.Equal(70001, request.Aircraft.TakeOffMassInKilograms);
            Assert.Equal(WakeTurbulence.HighDensity, request.Aircraft.WakeTurbulenceCategory);
            Assert.Equal(FlightRule.Y, request.FlightSpecification.FlightRule);
            Assert.Equal(FlightType.NotScheduled, request.FlightSpecification.FlightType);
            // Cruise speed 400 and minimum level 250 are not passed in. Only 350 is, and it
            // becomes the maximum level.
            Assert.Equal(400, request.FlightSpecification.CruiseSpeed);
            Assert.Equal(250, request.FlightSpecification.FlightLevelConfiguration.MinCruiseFlightLevel);
            Assert.Equal(350, request.FlightSpecification.FlightLevelConfiguration.MaxCruiseFlightLevel);

            var equipment = request.Equipment.AircraftEquipment;
            Assert.True(equipment.RadioAndNavEquipment.StandardEquipment && equipment.RadioAndNavEquipment.Vhf && equipment.RadioAndNavEquipment.Gnss);
            Assert.True(equipment.RadioAndNavEquipment.Rvsm && equipment.RadioAndNavEquipment.Vhf833Spacing && equipment.RadioAndNavEquipment.Pbn);
            Assert.False(equipment.RadioAndNavEquipment.Tacan);
            // PBN pairs A1, B1, D1 and S2 set these four flags. L1 is absent, so Rnp4 stays false.
            Assert.True(equipment.PerformanceBasedNavigation.Rnav10 && equipment.PerformanceBasedNavigation.Rnav5_All);
            Assert.True(equipment.PerformanceBasedNavigation.Rnav1_All && equipment.PerformanceBasedNavigation.Rnp_Approach_BAROVNAV);
            Assert.False(equipment.PerformanceBasedNavigation.Rnp4);
            Assert.Equal("PBN/A1B1D1S2", equipment.NavigationEquipment);
            var surveillance = request.Equipment.AircraftSurveillanceEquipment;
            Assert.True(surveillance.AdsCapabilities.Adsb_1090_Out);
            Assert.True(surveillance.ModeS.EnhancedSurveillance && surveillance.ModeS.ExtendedSquitterADSB);

            // what the client posts
            JObject json = JObject.Parse(JsonConvert.SerializeObject(request));
            // Newtonsoft serializes the request with its property names as JSON keys.
            Assert.Equal("EDDM", (string)json["DestinationAirport"]["Icao"]);
            Assert.True((bool)json["Equipment"]["AircraftEquipment"]["RadioAndNavEquipment"]["Gnss"]);
        }

        // Item 10a: N stands alone (nil equipment); with other letters it makes every capability false. S is a bundle.
        [Fact]
        public void NilEquipmentStandsAloneAndStandardEquipmentIsABundle()
        {
            Assert.True(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificRadioAndNavEquipment("N", RadioAndNavEquipmentEnum.Nil));
            // With N among other letters, even the listed G is reported missing.
            Assert.False(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificRadioAndNavEquipment("NG", RadioAndNavEquipmentEnum.GNSS));
            Assert.False(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificRadioAndNavEquipment("SG", RadioAndNavEquipmentEnum.Nil));
            Assert.True(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificRadioAndNavEquipment("S", RadioAndNavEquipmentEnum.ILS));
            // An empty equipment string reports every capability as missing.
            Assert.False(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificRadioAndNavEquipment("", RadioAndNavEquipmentEnum.VHF));
        }

        // Item 18 PBN/: read in pairs from the start, so a code out of step is not found.
        [Fact]
        public void PbnCodesAreReadInPairs()
        {
            // The string is read as B2, D2 and L1, and L1 is the RNP4 code.
            Assert.True(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificPBNEquipment("B2D2L1", PBNCapabilities.RNP4));
            // The pairs are "XA" and "1", so A1 never lines up.
            Assert.False(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificPBNEquipment("XA1", PBNCapabilities.RNAV10));
            // A1 is RNAV10. RNAV5All needs B1.
            Assert.False(AircraftEquipmentHelper.IsAircraftEquipedWithSpecificPBNEquipment("A1", PBNCapabilities.RNAV5All));
        }

        // Z (other equipment) names the NAV/ text instead of the PBN/ one; the SSR letters overwrite each other in order.
        [Fact]
        public void OtherEquipmentAndModeSFollowTheirCodes()
        {
            var equipment = AircraftEquipmentHelper.GetEquipment(Aircraft("GZ", "EI", "PBN/A1")).AircraftEquipment;
            // With Z present, the navigation text is expected to be "NAV/GZ" and not the PBN/A1
            // entry.
            Assert.Equal("NAV/GZ", equipment.NavigationEquipment);
            var modeS = AircraftEquipmentHelper.GetModeS("EI");
            Assert.True(modeS.ModeSCapable && modeS.AircraftIdentification);
            Assert.False(modeS.PressureAltitude || modeS.ExtendedSquitterADSB);
            // A null aircraft still yields an equipment object, only without Mode S data.
            var none = AircraftEquipmentHelper.GetEquipment(null);
            Assert.Null(none.AircraftSurveillanceEquipment.ModeS);
        }
    }
}
