using System.Collections.Generic;
using System.Linq;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASGeometry.Coordinates;
using Xunit;

namespace SelnoTix.Tests.GenericConverters
{
    public class GenericCSVConvertersTests
    {
        static IAirport Airport(string icao, string iata) =>
            new EAirport(new EPoint(0, 0, 0, "", "", icao, icao, "", "", icao), true, "", AirportTypeEnum.AIRPORT, "", false, iata);

        // The airport manager the callers hand in (008's, not built yet) over 009's airports.
        class Airports : List<IAirport>, IAirportManager
        {
            public IEnumerable<IAirport> GetAllAirports() => this;
            public IAirport GetAirportByIATA(string code) => Find(a => a.IATA == code);
            public IAirport GetAirportByICAO(string code) => Find(a => a.Identifier == code);
            public IAirport GetAirportByName(string name) => Find(a => a.Name == name);
        }

        static readonly Airports s_Airports = new Airports
        {
            Airport("EDDF", "FRA"), Airport("EGLL", "LHR"), Airport("KJFK", "JFK"), Airport("KLAX", "LAX"), Airport("EKCH", "CPH")
        };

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
            var converter = GenericCSVConverters.GetAirportListConverter(s_Airports);

            // Three letters are IATA, four ICAO, upper-cased; other lengths and unknown codes add nothing.
            var airports = (List<IAirport>)converter.Convert("eddf  LHR XY ZZZZ");
            Assert.Equal(new[] { "EDDF", "EGLL" }, airports.Select(a => a.Identifier));
            Assert.Equal("EDDF EGLL ", converter.ConvertBack(airports));
            Assert.Empty(GenericCSVConverters.GetAirportList(" ", s_Airports));
        }

        [Fact]
        public void WildCardCodesSearchPrefixAndSuffixAndTheListGoesOn()
        {
            var converter = GenericCSVConverters.GetAirportIdentifierListConverter(s_Airports, true);

            // A trailing wildcard is a prefix search, a leading one a suffix search; codes after a
            // wildcard code are still looked up.
            Assert.Equal(new[] { "EDDF", "KJFK", "KLAX", "EGLL" }, (List<string>)converter.Convert("EDDF K* EGLL"));
            Assert.Equal(new[] { "EGLL" }, (List<string>)converter.Convert("#LL"));
            // "*" alone matches every airport once.
            Assert.Equal(s_Airports.Count, ((List<string>)converter.Convert("*")).Count);

            // Without wildcards allowed, "K*" is a two-letter code and adds nothing.
            Assert.Empty(GenericCSVConverters.GetAirportList("K*", s_Airports));
        }

        [Fact]
        public void SingleAirportCodeConvertsBothWays()
        {
            var converter = GenericCSVConverters.GetAirportConverter(s_Airports);

            var airport = (IAirport)converter.Convert("fra");
            Assert.Equal("EDDF", airport.Identifier);
            Assert.Equal("EDDF", converter.ConvertBack(airport));
            Assert.Null(converter.Convert("EDD"));
        }

        [Fact]
        public void WildCardEnabledIdentifierTakesOneCodeOrPattern()
        {
            var converter = GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(s_Airports);

            Assert.Equal(new[] { "KJFK", "KLAX" }, (IEnumerable<string>)converter.Convert("K#"));
            Assert.Equal(new[] { "EKCH" }, (IEnumerable<string>)converter.Convert("cph"));
            // An unknown code leaves a null entry; blank text an empty list.
            Assert.Equal(new string[] { null }, (IEnumerable<string>)converter.Convert("ZZZZ"));
            Assert.Empty((IEnumerable<string>)converter.Convert(" "));
            Assert.Equal("KJFK KLAX", converter.ConvertBack(new[] { "KJFK", "KLAX" }));
        }
    }
}
