using System;
using System.ComponentModel;
using Moq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.BorderIntersection.Entity;
using BorderUtility = SelnoTix.Domain.BorderIntersection.Managers.Common.Utility;
using SelnoTix.Domain.BorderIntersection.Managers.Translation;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainBorderIntersection
{
    [Collection(Installation.Collection)]
    public class TranslationTests
    {
        // The flight as the border service takes it (the translation of an answer needs the flight log's events: see README): aircraft, airports, level, the trimmed ATC route and, with no
        // SID/STAR options of the flight, the longest SID/STAR; only a single-leg flight is taken.
        [Fact]
        public void FlightSpecificationBecomesTheServicesFlight()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection);
                flight.SIDSTARCalculationOptions = null;
                flight.FlightRoute = flight.DestinationFlightRouteController.CreateFlightRoute(flight.FlightRules, "DCT FFM UL975 MIQ DCT ",
                    SelnoTix.Domain.ASRoute.ExtentionMethods.SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());

                var converted = flight.ConvertFlightSpecification();
                Assert.Equal(("OY-KAA", "B738", "B738", 350), (converted.AircraftTailNumber, converted.TypeOfAircraft, converted.ICAOIdent, converted.FlightLevel));
                Assert.Equal(("EDDF", "EDDM", Nav2Time), (converted.DepartureAirport, converted.DestinationAirport, converted.ScheduledTimeOfDeparture));
                Assert.Equal(flight.FlightRoute.ATCRoute.Trim(), converted.ATCRoute);
                Assert.Contains("UL975", converted.ATCRoute);
                var options = converted.CalculationOptions.SIDSTAROptions;
                Assert.Equal((true, false, false, false), (options.UseLongestSIDSTAR, options.UseShortestSIDSTAR, options.UseStaticSIDSTARDistance, options.FullSIDSTARCalculation));

                Assert.Throws<ArgumentNullException>(() => ((IEFlightSpecification)null).ConvertFlightSpecification());
                // a failed answer gives no items; no answer is an error
                Assert.Empty(new SelnoTix.Foundation.ASWebServices.Services.BorderIntersectionResponse { Success = false }.TranslateToBorderIntersectionResult(flight, null).Items);
                Assert.Throws<ArgumentNullException>(() => ((SelnoTix.Foundation.ASWebServices.Interfaces.IBorderIntersectionResponse)null).TranslateToBorderIntersectionResult(flight, null));
                Assert.Throws<ArgumentException>(() => new Mock<IEFlightSpecification>().Object.ConvertFlightSpecification());
            }
        }

        private static readonly DateTime Nav2Time = new DateTime(2024, 3, 1, 12, 0, 0);

        // The labels of a border: one-sided towards international airspace, an unnamed area as "Unknown".
        [Fact]
        public void BorderLabelsNameBothSidesOrTheInternationalSide()
        {
            var germany = new NationalAirspace { Name = "Germany", CountryCode = "DE" };
            var austria = new NationalAirspace { Name = "", CountryCode = "AT" };
            var international = new NationalAirspace { Name = "International" };
            Assert.Equal("DE - AT", BorderUtility.GetCountryISOIntersection(germany, austria));
            Assert.Equal("Enter  DE", BorderUtility.GetCountryISOIntersection(international, germany));
            Assert.Equal("Exit  AT", BorderUtility.GetCountryISOIntersection(austria, international));
            Assert.Equal("Germany - Unknown", BorderUtility.GetCountryNameIntersection(germany, austria));
        }

        // An item's EET shares the total time in proportion to distance; its level gives its elevation in metres
        // and only a changed value is notified.
        [Fact]
        public void ItemTimesFollowDistanceAndLevelNotifiesChanges()
        {
            var item = new BorderIntersectionItem { DistanceFromStart = 300 };
            Assert.Equal(TimeSpan.FromMinutes(54), item.CalculateEET(TimeSpan.FromMinutes(30), 100, 1000, TimeSpan.FromHours(2)));

            int changes = 0;
            ((INotifyPropertyChanged)item).PropertyChanged += (s, e) => changes++;
            item.FlightLevel = 350;
            item.FlightLevel = 350;
            Assert.Equal((1, 10668), (changes, item.Elevation));
        }
    }
}
