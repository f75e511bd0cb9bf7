// Stand-in for Microsoft.SqlServer.Types.SqlGeography, part 2: the type as a SQL Server user-defined type, so that
// SqlClient reads a geography column into it (SqlDataReader.GetValue) and sends it as a parameter. The stand-in's
// own binary form: a null flag, the SRID and the shape in NetTopologySuite's well-known binary.
using System.IO;
using Microsoft.SqlServer.Server;
using NetTopologySuite.IO;

namespace Microsoft.SqlServer.Types
{
    [SqlUserDefinedType(Format.UserDefined, MaxByteSize = -1, IsByteOrdered = false, Name = "geography")]
    public partial class SqlGeography : IBinarySerialize
    {
        public void Read(BinaryReader r)
        {
            if (r.ReadBoolean())
                return;
            STSrid = r.ReadInt32();
            m_Geometry = new WKBReader(s_Factory.GeometryServices).Read(r.ReadBytes(r.ReadInt32()));
        }

        public void Write(BinaryWriter w)
        {
            w.Write(IsNull);
            if (IsNull)
                return;
            w.Write(STSrid.IsNull ? 4326 : STSrid.Value);
            byte[] wkb = new WKBWriter(ByteOrder.LittleEndian, false, HasZ).Write(m_Geometry);
            w.Write(wkb.Length);
            w.Write(wkb);
        }
    }
}
