// Stand-in for Microsoft.SqlServer.Types.SqlGeometry (SQL Server's planar geometry type; the real
// one needs a Windows-only native library). Only the members the suite calls, read from a
// NetTopologySuite geometry.
using System;
using System.Data.SqlTypes;
using System.Linq;
using NetTopologySuite.Geometries;

namespace Microsoft.SqlServer.Types
{
    [Serializable]
    public class SqlGeometry
    {
        private readonly Geometry m_Geometry;

        /// <summary>
        /// Instances come only from this internal constructor, and passing null makes a Null
        /// instance. The real type has a public parameterless constructor.
        /// </summary>
        internal SqlGeometry(Geometry geometry)
        {
            m_Geometry = geometry;
        }

        public bool IsNull => m_Geometry == null;

        public SqlString STGeometryType() => IsNull ? SqlString.Null : new SqlString(m_Geometry.GeometryType);

        public SqlInt32 STNumPoints() => IsNull ? SqlInt32.Null : new SqlInt32(m_Geometry.NumPoints);

        /// <summary>The n-th vertex (1-based).</summary>
        public SqlGeometry STPointN(int n)
        {
            if (IsNull || n < 1 || n > m_Geometry.NumPoints)
                return new SqlGeometry(null);
            return new SqlGeometry(m_Geometry.Factory.CreatePoint(m_Geometry.Coordinates[n - 1].Copy()));
        }

        public SqlGeometry STStartPoint() => STPointN(1);

        public SqlGeometry STEndPoint() => IsNull ? this : STPointN(m_Geometry.NumPoints);

        public SqlInt32 STNumGeometries() => IsNull ? SqlInt32.Null : new SqlInt32(m_Geometry.NumGeometries);

        public SqlGeometry STGeometryN(int n)
        {
            if (IsNull || n < 1 || n > m_Geometry.NumGeometries)
                return new SqlGeometry(null);
            return new SqlGeometry(m_Geometry.GetGeometryN(n - 1).Copy());
        }

        public bool HasZ => !IsNull && m_Geometry.Coordinates.Any(c => !double.IsNaN(c.Z));

        public SqlDouble STX => m_Geometry is Point p && !p.IsEmpty ? new SqlDouble(p.X) : SqlDouble.Null;

        public SqlDouble STY => m_Geometry is Point p && !p.IsEmpty ? new SqlDouble(p.Y) : SqlDouble.Null;

        public SqlDouble Z => m_Geometry is Point p && !p.IsEmpty && !double.IsNaN(p.Coordinate.Z) ? new SqlDouble(p.Coordinate.Z) : SqlDouble.Null;
    }
}
