/*
 * Creates a separate GIS database for each instance from the 078 schema script and offers one
 * insert method per table, so a test fills exactly the rows it needs. Shapes are sent as SQL
 * Server geography values parsed from WKT text, and metadata as a small XML element.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.SqlServer.Types;
using SelnoTix.Tests.SqlServerStandIn;

namespace SelnoTix.Tests.GISFoundation
{
    /// <summary>A GIS database of the SQL Server stand-in with 078's schema, and its rows as the tests insert them.</summary>
    internal sealed class GISData
    {
        /// <summary>
        /// This runs as a field initializer, so every new GISData makes a new database and tests
        /// never see each other's rows.
        /// </summary>
        public readonly string Database = SqlServer.NewDatabase("GIS", "078_ASGISFoundationv01/src/Database/GIS.sql");

        public string ConnectionString => SqlServer.ConnectionString(Database);

        /// <summary>
        /// Builds a closed ring of five corners in longitude-latitude order, with the first corner
        /// repeated at the end. The corners run counterclockwise on the map, which SQL Server
        /// geography reads as the small box inside. Box(8, 54.5, 13, 57.8) gives POLYGON ((8 54.5,
        /// 13 54.5, 13 57.8, 8 57.8, 8 54.5)). Invariant formatting keeps the decimal point
        /// independent of culture.
        /// </summary>
        public static string Box(double west, double south, double east, double north) =>
            FormattableString.Invariant($"POLYGON (({west} {south}, {east} {south}, {east} {north}, {west} {north}, {west} {south}))");

        static SqlParameter Shape(string wkt) => new SqlParameter { SqlDbType = SqlDbType.Udt, UdtTypeName = "geography", Value = SqlGeography.Parse(wkt) };

        /// <summary>
        /// The admin and sovereignt attributes appear only when admin is given. Meta("Denmark")
        /// gives a name and geounit of Denmark and nothing more.
        /// </summary>
        public static string Meta(string name, string admin = null, string sovereign = null) =>
            "<EGeoMetaDataMap name=\"" + name + "\" geounit=\"" + name + "\"" + (admin == null ? "" : " admin=\"" + admin + "\" sovereignt=\"" + sovereign + "\"") + " />";

        public void Type(int id, string name) =>
            SqlServer.Execute(Database, "INSERT INTO COUNTRYTYPES (ID, COUNTRYTYPE) VALUES (@Id, @Type)", "@Id", id, "@Type", name);

        /// <summary>
        /// The one code fills both GEOUNITCODE and SOVTERRCODE, and the metadata is built from the
        /// name.
        /// </summary>
        public void Territory(int id, string code, int type, string name, string wkt) =>
            SqlServer.Execute(Database, "INSERT INTO TERRITORIES (ID, GEOUNITCODE, SOVTERRCODE, TERRITORYTYPEID, NAME, METADATA, TERRITORYSURFACE) VALUES (@Id, @Code, @Code, @Type, @Name, @Meta, @Shape)",
                "@Id", id, "@Code", code, "@Type", type, "@Name", name, "@Meta", Meta(name), "@Shape", Shape(wkt));

        /// <summary>
        /// The meta text goes in as given, so a test can store empty metadata.
        /// </summary>
        public void Country(int id, string code, int territory, int type, string meta, string wkt) =>
            SqlServer.Execute(Database, "INSERT INTO COUNTRIES (ID, GEOUNITCODE, TERRITORYID, COUNTRYTYPEID, METADATA, COUNTRYSURFACE) VALUES (@Id, @Code, @Territory, @Type, @Meta, @Shape)",
                "@Id", id, "@Code", code, "@Territory", territory, "@Type", type, "@Meta", meta, "@Shape", Shape(wkt));

        /// <summary>
        /// The metadata name is the ISO code followed by " EEZ".
        /// </summary>
        public void Zone(int id, string iso, int country, string wkt) =>
            SqlServer.Execute(Database, "INSERT INTO ECONOMYZONES (ID, ISOCODE, COUNTRYID, METADATA, EEZSURFACE) VALUES (@Id, @Iso, @Country, @Meta, @Shape)",
                "@Id", id, "@Iso", iso, "@Country", country, "@Meta", Meta(iso + " EEZ"), "@Shape", Shape(wkt));
    }
}
