using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using ASConfiguration;
using SelnoTix.ASGeography.Entity;
using SelnoTix.ASGeography.Entity.Calculators;
using SelnoTix.ASGeography.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.GISFoundation;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using Xunit;

namespace SelnoTix.Tests.ASGeography
{
    /// <summary>
    /// The GIS manager as the application resolves it, reading a GIS database of the SQL Server stand-in named by the
    /// application settings' border-intersection data set: Denmark (with Greenland) and Sweden, an international
    /// territory in the Atlantic and a disputed island.
    /// </summary>
    [Collection(Installation.Collection)]
    public class GeographyTests
    {
        static GISData World()
        {
            var gis = new GISData();
            gis.Type(1, "Geo unit");
            gis.Type(2, "Sovereign country");
            gis.Type(3, "Disputed");
            gis.Territory(1, "DNK", 2, "Denmark", GISData.Box(8, 54.5, 13, 57.8));
            gis.Territory(2, "SWE", 2, "Sweden", GISData.Box(13, 55, 24, 69));
            gis.Territory(3, "INT", 2, "International", GISData.Box(-40, 30, -30, 40));
            gis.Country(10, "DNK", 1, 1, GISData.Meta("Denmark", "Denmark", "Denmark"), GISData.Box(8, 54.5, 13, 57.8));
            gis.Country(11, "GRL", 1, 1, GISData.Meta("Greenland", "Greenland", "Denmark"), GISData.Box(-73, 60, -12, 83));
            gis.Country(12, "SWE", 2, 2, GISData.Meta("Sweden"), GISData.Box(13, 55, 24, 69));
            gis.Country(13, "HAN", 0, 3, GISData.Meta("Hans Island"), GISData.Box(-67, 80.8, -66.5, 80.9));
            gis.Zone(20, "DNK", 10, GISData.Box(3, 53, 16, 58.5));
            return gis;
        }

        static readonly GISData s_World = World();

        /// <summary>The installation with the border-intersection data set on the given database, the application started on it.</summary>
        static Installation Install(GISData gis) => new Installation(gis: gis.ConnectionString);

        static MGISManager Manager() => (MGISManager)EApplication.GenericInstance.ResolveManager(typeof(IMGISManager));

        static MLocation Location => MDefaultGISLocation.CreateDefaultGISLocation();

        static ASPoint Geo(double lat, double lon) => new ASPoint(new ASSphereCoord2D(lat, lon));

        [Fact]
        public void ApplicationResolvesOneGISManager()
        {
            using (Install(s_World))
                Assert.Same(Manager(), EApplication.GenericInstance.ResolveManager(typeof(IMGISManager)));
        }

        // Territories are read once and again on a forced update.
        [Fact]
        public void TerritoriesAreCachedUntilAForcedUpdate()
        {
            var gis = World();
            using (Install(gis))
            {
                var territories = (MGISTerritorialRepository)Manager().GetTerritorialRepository(Location);
                Assert.Equal(new[] { "Denmark", "International", "Sweden" }, territories.GetAllTerritories().Select(t => t.NationName).OrderBy(n => n));
                gis.Territory(4, "NOR", 2, "Norway", GISData.Box(5, 58, 31, 71));
                Assert.Same(territories, Manager().GetTerritorialRepository(Location));
                var again = (MGISTerritorialRepository)Manager().GetTerritorialRepository(Location, true);
                Assert.Equal("Norway", again.GetTerritory("Norway").NationName);
            }
        }

        // The kind of country follows its type and, for a geo unit, its admin and sovereign metadata.
        [Fact]
        public void CountriesTakeTheirKindAndTerritory()
        {
            using (Install(s_World))
            {
                var countries = (MGISCountryRepository)Manager().GetCountryRepository(Location);
                Assert.IsType<ESovereignCountry>(countries.GetCountry("Denmark"));
                Assert.IsType<ECountry>(countries.GetCountry("Greenland"));
                Assert.IsType<ESovereignCountry>(countries.GetCountry("Sweden"));
                Assert.IsType<EDisputedCountry>(countries.GetCountry("Hans Island"));
                Assert.Equal(new[] { "Greenland" }, countries.GetAllCountriesStartingWith("Gr").Select(c => c.AreaName));
                var denmark = Manager().TerritorialRepository.GetTerritory("Denmark");
                Assert.Equal(new[] { "Denmark", "Greenland" }, denmark.Countries.Select(c => c.AreaName).OrderBy(n => n));
                Assert.Equal("International", Manager().TerritorialRepository.GetInternationalTerritory().NationName);
            }
        }

        [Fact]
        public void EconomicZoneBelongsToItsCountry()
        {
            using (Install(s_World))
            {
                var zones = Manager().GetEconomicalZonesRepository(Location);
                var zone = Assert.IsType<EEconomicZone>(Assert.Single(zones.GetAllData()));
                Assert.Same(zone, Manager().CountryRepository.GetCountry("Denmark").EconomicZone);
                Assert.Equal("DNK", zone.ISOCode);
            }
        }

        // A point is located in its country; a leg from Denmark into Sweden crosses their border at 13E, where
        // each country's crossing names its neighbour too.
        [Fact]
        public void PointsAndBorderCrossings()
        {
            using (Install(s_World))
            {
                var countries = (MGISCountryRepository)Manager().GetCountryRepository(Location);
                Assert.True(countries.TryLocateCountry(new ASSphereCoord2D(56, 10), out EState found));
                Assert.Equal("Denmark", found.AreaName);
                Assert.False(countries.TryLocateCountry(new ASSphereCoord2D(50, -20), out found));

                Assert.True(countries.TryLocateBorderIntersections(new ASSegment(Geo(56, 10), Geo(56.2, 16)), out var crossings, 0.001));
                Assert.All(crossings, c => Assert.Equal(new[] { "Denmark", "Sweden" }, c.Item3.Select(s => s.AreaName).OrderBy(n => n)));
                Assert.All(crossings, c => Assert.Equal(13, c.Item2.SpherePos2D.Longitude, 2));
            }
        }

        // The route engine's calculators: countries crossed by a leg, and the territory of a point (the
        // international one outside all land).
        [Fact]
        public void CalculatorsForTheRouteEngine()
        {
            using (Install(s_World))
            {
                Assert.True(new ASCountryBorderIntersectionCalculator().TryCalculateBorderIntersection(new ASSegment(Geo(56, 10), Geo(56.2, 16)), out var crossings));
                Assert.Contains(crossings, c => c.Item3.Any(a => a.AreaName == "Sweden"));

                var territories = (MGISTerritorialRepository)Manager().GetTerritorialRepository(Location);
                var calculator = new ASTerritoryBorderIntersectionCalculator(territories, territories.GetInternationalTerritory());
                Assert.Equal("Sweden", calculator.LocateTerritory(new ASSphereCoord2D(60, 15)).NationName);
                Assert.Equal("International", calculator.LocateTerritory(new ASSphereCoord2D(50, -20)).NationName);
                Assert.Throws<ArgumentNullException>(() => new ASTerritoryBorderIntersectionCalculator(territories, null));
            }
        }

        // Metadata to XML and back; a lone quote is doubled, and a key is taken once only.
        [Fact]
        public void MetaDataMapRoundTrip()
        {
            var map = EGeoMetaDataMap.FromXML(XElement.Parse("<m name=\"Cote d'Ivoire\" iso_n3=\"384\" />"));
            Assert.Equal("Cote d'Ivoire", map["name"]);
            Assert.Equal("Cote d''Ivoire", (string)EGeoMetaDataMap.ToXML(map).Attribute("name"));
            Assert.Throws<Exception>(() => map.AddMetaData("name", "again"));
            Assert.False(map.TryLookupMetaData("admin", out string _));
        }
    }
}
