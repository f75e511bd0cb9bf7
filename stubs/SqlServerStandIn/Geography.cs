// Part of the SQL Server stand-in: the method ToString() of a geography column (its well-known text), which the
// translated SQL calls as the SQLite function GeographyToString(column). The column holds the binary form of the
// SqlGeography stand-in (stubs/Microsoft.SqlServer.Types), which reads it back.
using System.IO;
using Microsoft.SqlServer.Types;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    [SqliteFunction(Name = "GeographyToString", Arguments = 1, FuncType = FunctionType.Scalar)]
    public class GeographyToString : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (!(args[0] is byte[] bytes))
                return null;
            var geography = new SqlGeography();
            geography.Read(new BinaryReader(new MemoryStream(bytes)));
            return geography.IsNull ? null : geography.ToString();
        }
    }
}
