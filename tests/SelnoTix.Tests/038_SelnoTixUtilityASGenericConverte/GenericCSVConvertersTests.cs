using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGenericConverters;
using Xunit;

namespace SelnoTix.Tests.GenericConverters
{
    [Collection(Installation.Collection)]
    public class GenericCSVConvertersTests
    {
        // The airport manager the callers hand in: 008's over the NAV2 airports of the test data set (EDDF FRA, EDDM MUC,
        // EGLL LHR, KJFK JFK, KLAX LAX, EKCH CPH).
        static void WithAirports(Action<IAirportManager> test)
        {
            using (var installation = Nav2.Install())
                test(AirportManager.GetInstance(Nav2.ValidTime, installation.User));
        }

        [Fact]
        public void StringListSplitsOnSpacesAndJoinsBack()
        {
            var converter = GenericCSVConverters.GetStringListConverter();

            var list = (IEnumerable<string>)converter.Convert("B738 A320 E190");
            Assert.Equal(new[] { "B738", "A320", "E190" }, list);
            Assert.Equal("B738 A320 E190", converter.ConvertBack(list));
            Assert.Null(converter.Convert(""));
        }

        [Fact]
        public void AirportListLooksUpIataAndIcaoCodes()
        {
            WithAirports(manager =>
            {
                var converter = GenericCSVConverters.GetAirportListConverter(manager);

                // Three letters are IATA, four ICAO, upper-cased; other lengths and unknown codes add nothing.
                var airports = (List<IAirport>)converter.Convert("eddf  LHR XY ZZZZ");
                Assert.Equal(new[] { "EDDF", "EGLL" }, airports.Select(a => a.Identifier));
                Assert.Equal("EDDF EGLL ", converter.ConvertBack(airports));
                Assert.Empty(GenericCSVConverters.GetAirportList(" ", manager));
            });
        }

        [Fact]
        public void WildCardCodesSearchPrefixAndSuffixAndTheListGoesOn()
        {
            WithAirports(manager =>
            {
                var converter = GenericCSVConverters.GetAirportIdentifierListConverter(manager, true);

                // A trailing wildcard is a prefix search, a leading one a suffix search; codes after a
                // wildcard code are still looked up.
                Assert.Equal(new[] { "EDDF", "KJFK", "KLAX", "EGLL" }, (List<string>)converter.Convert("EDDF K* EGLL"));
                Assert.Equal(new[] { "EGLL" }, (List<string>)converter.Convert("#LL"));
                // "*" alone matches every airport once.
                Assert.Equal(manager.GetAllAirports().Count(), ((List<string>)converter.Convert("*")).Count);

                // Without wildcards allowed, "K*" is a two-letter code and adds nothing.
                Assert.Empty(GenericCSVConverters.GetAirportList("K*", manager));
            });
        }

        [Fact]
        public void SingleAirportCodeConvertsBothWays()
        {
            WithAirports(manager =>
            {
                var converter = GenericCSVConverters.GetAirportConverter(manager);

                var airport = (IAirport)converter.Convert("fra");
                Assert.Equal("EDDF", airport.Identifier);
                Assert.Equal("EDDF", converter.ConvertBack(airport));
                Assert.Null(converter.Convert("EDD"));
            });
        }

        [Fact]
        public void WildCardEnabledIdentifierTakesOneCodeOrPattern()
        {
            WithAirports(manager =>
            {
                var converter = GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(manager);

                Assert.Equal(new[] { "KJFK", "KLAX" }, (IEnumerable<string>)converter.Convert("K#"));
                Assert.Equal(new[] { "EKCH" }, (IEnumerable<string>)converter.Convert("cph"));
                // An unknown code leaves a null entry; blank text an empty list.
                Assert.Equal(new string[] { null }, (IEnumerable<string>)converter.Convert("ZZZZ"));
                Assert.Empty((IEnumerable<string>)converter.Convert(" "));
                Assert.Equal("KJFK KLAX", converter.ConvertBack(new[] { "KJFK", "KLAX" }));
            });
        }
    }
}
