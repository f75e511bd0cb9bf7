/*
 * Turns spherical coordinates into SQL Server geography lines: GetSpatialString writes a position
 * as "longitude latitude" text, and GetSpatialLineTo joins two such texts into a LINESTRING,
 * parses it with SRID 4326, and repairs it with MakeValid if STIsValid rejects it.
 */
using System.Data.SqlTypes;
using System.Globalization;
using Microsoft.SqlServer.Types;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Utility.ASGeometry.GeoUtils.SpatialExtensions
{
    public static class SpatialExtensions
    {
        public static string GetSpatialString(this ISphericalCoordinate position) // spherical
        {
            // Longitude comes first, as the text format expects, and invariant culture keeps the
            // decimal point, so 12.5 is never written as "12,5".
            return $"{position.Longitude.ToString(CultureInfo.InvariantCulture)} {position.Latitude.ToString(CultureInfo.InvariantCulture)}";
        }

        public static SqlGeography GetSpatialLineTo(this ISphericalCoordinate position, ISphericalCoordinate otherPosition)
        {
            var sqlGeographyString = "LINESTRING(";
            sqlGeographyString += position.GetSpatialString() + ", " + otherPosition.GetSpatialString();
            sqlGeographyString += ")";
            var sqlGeo = SqlGeography.STLineFromText(new SqlChars(new SqlString(sqlGeographyString)), GeoUtils.Srid);
            if (!sqlGeo.STIsValid().Value)
            {
                sqlGeo = sqlGeo.MakeValid();
            }

            return sqlGeo;
        }
    }
}
