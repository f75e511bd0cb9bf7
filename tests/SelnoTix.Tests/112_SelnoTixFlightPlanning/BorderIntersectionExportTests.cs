using System;
using System.IO;
using System.Text;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.FlightPlanning.BorderIntersection;
using SelnoTix.Utility.ASGeometry.Coordinates;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The border crossings of a route exported as CSV, as the border intersection view model's export
    /// writes them: one row per crossing (EET, ETA, waypoint or its position, airway, position, country, FIR,
    /// quoted distance, permit), in UTF-16.
    /// </summary>
    public class BorderIntersectionExportTests
    {
        [Fact]
        public void EachCrossingIsOneCsvRowAndAnUnnamedWaypointShowsItsPosition()
        {
            var named = new BorderIntersectionItem
            {
                BorderIntersectionItemType = BorderIntersectionItemType.WayPoint, WayPoint = "TABUM", ConnectionToNextItem = "UL975",
                Position = new ASSphereCoord2D(49.5, 10.0), EET = new TimeSpan(1, 5, 0), CountryISO = "DE", CountryName = "Germany",
                FIRICAOCode = "EDMM", FIRName = "MUENCHEN", Permit = "none"
            };
            var unnamed = new BorderIntersectionItem
            {
                BorderIntersectionItemType = BorderIntersectionItemType.WayPoint, Position = new ASSphereCoord2D(48.0, 11.5), EET = new TimeSpan(1, 40, 0)
            };
            string file = Path.Combine(Path.GetTempPath(), "k112-border-" + Guid.NewGuid().ToString("N") + ".csv");

            CsvFileWriter.WriteCsvFile(file, new[] { named, unnamed });

            string[] rows = File.ReadAllText(file, Encoding.Unicode).Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            File.Delete(file);
            Assert.Equal(2, rows.Length);
            Assert.StartsWith("01:05,", rows[0]);
            Assert.Contains(",TABUM,UL975,", rows[0]);
            Assert.Contains(",DE,Germany,EDMM,MUENCHEN,\"", rows[0]);
            Assert.EndsWith(",none,", rows[0]);
            Assert.StartsWith("01:40,", rows[1]);
            Assert.Contains("," + unnamed.Position.ToIcaoString() + ",", rows[1]);
        }

        // A name holding a comma stays one quoted cell, and a crossing without a position keeps an empty
        // position cell, so the later columns stay in place.
        [Fact]
        public void ACommaInANameOrAMissingPositionShiftsNoColumn()
        {
            var crossing = new BorderIntersectionItem
            {
                BorderIntersectionItemType = BorderIntersectionItemType.CountryIntersection, EET = new TimeSpan(2, 0, 0),
                CountryISO = "KR", CountryName = "Korea, Republic of", FIRICAOCode = "RKRR", FIRName = "INCHEON", Permit = "none"
            };
            string file = Path.Combine(Path.GetTempPath(), "k112-border-" + Guid.NewGuid().ToString("N") + ".csv");

            CsvFileWriter.WriteCsvFile(file, new[] { crossing });

            string row = File.ReadAllText(file, Encoding.Unicode).TrimEnd();
            File.Delete(file);
            Assert.Equal("02:00," + crossing.ETA.ToShortTimeString() + ",,,,KR,\"Korea, Republic of\",RKRR,INCHEON,\"0\",none,", row);
        }

        [Fact]
        public void KmlExportDrawsThePathAndNamesEachPlacemarkByItsKind()
        {
            var waypoint = new BorderIntersectionItem
            {
                BorderIntersectionItemType = BorderIntersectionItemType.WayPoint, WayPoint = "ANEKI", Position = new ASSphereCoord2D(49.9, 8.9), Elevation = 1000
            };
            var border = new BorderIntersectionItem
            {
                BorderIntersectionItemType = BorderIntersectionItemType.CountryIntersection, CountryName = "Germany", CountryISO = "DE",
                Position = new ASSphereCoord2D(49.5, 10.2), DistanceFromStart = 60, Elevation = 1000
            };
            string file = Path.Combine(Path.GetTempPath(), "k112-border-" + Guid.NewGuid().ToString("N") + ".kml");

            KmlFileWriter.WriteKMLFile(file, new[] { waypoint, border });

            // the writer keeps the file open (it is never closed), so it is read beside it
            System.Xml.Linq.XDocument kml;
            using (var reader = new StreamReader(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                kml = System.Xml.Linq.XDocument.Load(reader);
            File.Delete(file);
            System.Xml.Linq.XNamespace ns = "http://www.opengis.net/kml/2.2";
            var names = System.Linq.Enumerable.ToList(System.Linq.Enumerable.Select(kml.Descendants(ns + "Placemark"), p => (string)p.Element(ns + "name")));
            Assert.Equal(new[] { "path", "ANEKI - Way point", "Germany - Country intersection" }, names);
            // the 1.1 degrees between the two are laid as a geodesic with a helper point every 100 km
            string path = (string)System.Linq.Enumerable.First(kml.Descendants(ns + "coordinates"));
            Assert.StartsWith("8.9,49.9,1000", path.Trim());
            Assert.True(path.Trim().Split(new[] { ' ', '\n' }, StringSplitOptions.RemoveEmptyEntries).Length >= 3);
        }
    }
}
