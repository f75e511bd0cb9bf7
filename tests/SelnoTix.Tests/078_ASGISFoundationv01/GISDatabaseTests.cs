/*
 * Fills a fresh GISData database per test and reads it back through FGISDatabase. The tests check
 * which rows each map method keeps, which it leaves out, and which outline problems stop the read.
 * Country types, countries, territories and economic zones are each covered by one test.
 */
using System.Linq;
using ASGISFoundation_v_0_1;
using SelnoTix.Utility.ASGeometry.Shapes;
using Xunit;

namespace SelnoTix.Tests.GISFoundation
{
    public class GISDatabaseTests
    {
        [Fact]
        public void CountryTypesSkipEmptyNames()
        {
            var gis = new GISData();
            gis.Type(1, "Geo unit");
            gis.Type(2, "Sovereign country");
            gis.Type(3, "");
            var types = new FGISDatabase(gis.ConnectionString).GetCountryTypesMap();
            // Keys are the ID column, and the row with an empty name is dropped. Sorting makes the
            // check independent of the map's order.
            Assert.Equal(new[] { "1 Geo unit", "2 Sovereign country" }, types.Select(t => t.Key + " " + t.Value.CountryType).OrderBy(t => t));
        }

        // The outline comes back as a surface; a country whose outline is no surface is left out.
        [Fact]
        public void CountriesWithTheirOutlines()
        {
            var gis = new GISData();
            gis.Country(10, "DNK", 1, 2, GISData.Meta("Denmark"), GISData.Box(8, 54.5, 13, 57.8));
            gis.Country(11, "BAD", 1, 2, GISData.Meta("Line"), "LINESTRING (0 0, 1 1)");
            // Empty metadata also keeps a country out, so only Denmark remains.
            gis.Country(12, "NOM", 1, 2, "", GISData.Box(0, 0, 1, 1));
            var countries = new FGISDatabase(gis.ConnectionString).GetCountryMap();
            var denmark = Assert.Single(countries).Value;
            Assert.Equal((10, "DNK", 2, 1, "Denmark"), (denmark.CountryId, denmark.ISOCode, denmark.CountryTypeId, denmark.TerritoryId, (string)denmark.MetaDataMap.Attribute("name")));
            // The point lies inside the box only when read as latitude 56, longitude 10, since 56
            // is outside the box's longitude range of 8 to 13.
            Assert.True(denmark.Surface.IsInside(new SelnoTix.Utility.ASGeometry.Primitives.ASPoint(new SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(56, 10))));
        }

        // Unlike countries, a bad outline stops the whole read.
        [Fact]
        public void TerritoriesAndABadOutlineAborts()
        {
            var gis = new GISData();
            gis.Territory(1, "DNK", 2, "Denmark", GISData.Box(8, 54.5, 13, 57.8));
            var territory = Assert.Single(new FGISDatabase(gis.ConnectionString).GetTerritoriesMap()).Value;
            Assert.Equal((1, "DNK", "DNK", "Denmark", 2), (territory.TerritoryId, territory.GeoUnitCode, territory.SovereignTerritoryCode, territory.Name, territory.TerritoryTypeId));
            // A box outline is read as an ASPolygon.
            Assert.IsType<ASPolygon>(territory.Surface);
            gis.Territory(2, "XXX", 2, "Line", "LINESTRING (0 0, 1 1)");
            // ThrowsAny accepts any exception type, so only the failure itself is checked.
            Assert.ThrowsAny<System.Exception>(() => new FGISDatabase(gis.ConnectionString).GetTerritoriesMap());
        }

        // A zone needs a country id of 1 or more.
        [Fact]
        public void EconomicZonesOfCountries()
        {
            var gis = new GISData();
            gis.Zone(20, "DNK", 10, GISData.Box(3, 53, 16, 58.5));
            gis.Zone(21, "XXX", 0, GISData.Box(0, 0, 1, 1));
            var zone = Assert.Single(new FGISDatabase(gis.ConnectionString).GetEconomicZoneMap()).Value;
            // No country 10 was inserted, yet the zone is returned, so the read needs no matching
            // country row.
            Assert.Equal((20, "DNK", 10), (zone.AreaId, zone.ISOCode, zone.CountryId));
        }
    }
}
