// Stand-in for SqlGeography of the Microsoft.SqlServer.Types package, whose spatial code needs a
// Windows-only native library. Only the members the project calls; the work is handed on to
// NetTopologySuite, which computes on longitude/latitude as plane coordinates (SQL Server works
// on the sphere, so crossing points on long legs differ slightly).
using System.Data.SqlTypes;
using NetTopologySuite.Geometries;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.IO;

namespace Microsoft.SqlServer.Types
{
    public class SqlGeography
    {
        private static readonly GeometryFactory Factory = new GeometryFactory();

        private readonly Geometry m_Geometry;

        /// <summary>
        /// An empty geography.
        /// </summary>
        public SqlGeography()
            : this(Factory.CreateGeometryCollection())
        {
        }

        private SqlGeography(Geometry geometry)
        {
            m_Geometry = geometry;
        }

        /// <summary>
        /// Well-known text, with "lon lat" coordinates.
        /// </summary>
        public static SqlGeography Parse(SqlString s)
        {
            return new SqlGeography(new WKTReader().Read(s.Value));
        }

        public static SqlGeography STLineFromText(SqlChars lineStringTaggedText, int srid)
        {
            return Parse(new SqlString(new string(lineStringTaggedText.Value)));
        }

        public SqlBoolean STIsValid()
        {
            return m_Geometry.IsValid;
        }

        public SqlGeography MakeValid()
        {
            return new SqlGeography(GeometryFixer.Fix(m_Geometry));
        }

        public SqlBoolean STIntersects(SqlGeography other)
        {
            return m_Geometry.Intersects(other.m_Geometry);
        }

        public SqlGeography STIntersection(SqlGeography other)
        {
            return new SqlGeography(m_Geometry.Intersection(other.m_Geometry));
        }

        public SqlGeography STUnion(SqlGeography other)
        {
            return new SqlGeography(m_Geometry.Union(other.m_Geometry));
        }

        public SqlGeography STDifference(SqlGeography other)
        {
            return new SqlGeography(m_Geometry.Difference(other.m_Geometry));
        }

        /// <summary>
        /// The type name, e.g. "LineString" or "MultiLineString".
        /// </summary>
        public SqlString STGeometryType()
        {
            return m_Geometry.GeometryType;
        }

        public SqlInt32 STNumGeometries()
        {
            return m_Geometry.NumGeometries;
        }

        /// <summary>
        /// 1-based, as in SQL.
        /// </summary>
        public SqlGeography STGeometryN(SqlInt32 n)
        {
            return new SqlGeography(m_Geometry.GetGeometryN(n.Value - 1));
        }

        public override string ToString()
        {
            return new WKTWriter().Write(m_Geometry);
        }
    }
}
