// Part of the SQL Server stand-in: one client connection speaking TDS 7.4 (the protocol of SQL Server 2012 that
// System.Data.SqlClient uses): pre-login (encryption not supported, so nothing is encrypted), login, SQL batches,
// RPC calls (stored procedures, sp_executesql), transaction requests and attention; answers are result sets,
// DONE tokens, RETURNVALUE tokens for output parameters and ERROR tokens.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    public class TdsSession
    {
        private const byte Reply = 0x04;
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS
        private static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        private readonly TcpClient m_Client;
        private readonly string m_Folder;
        private Stream m_Stream;
        private Engine m_Engine;
        private int m_PacketSize = 4096;
        private readonly MemoryStream m_Out = new MemoryStream();
        private BinaryWriter W => new BinaryWriter(m_Out, Encoding.Unicode, true);

        public TdsSession(TcpClient client, string folder)
        {
            m_Client = client;
            m_Folder = folder;
        }

        public void Run()
        {
            try
            {
                m_Stream = m_Client.GetStream();
                byte[] message;
                byte type;
                while ((message = ReadMessage(out type)) != null)
                {
                    var r = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
                    switch (type)
                    {
                        // The client's pre-login options are never read. The reply always offers
                        // ENCRYPTION = 2 (not supported) and MARS off, whereas SQL Server
                        // negotiates these options with the client.
                        case 0x12: PreLogin(); break;
                        case 0x10: Login(r); break;
                        case 0x01: SkipHeaders(r); Batch(Encoding.Unicode.GetString(r.ReadBytes(message.Length))); break;
                        case 0x03: SkipHeaders(r); Rpc(r, message.Length); break;
                        case 0x0E: SkipHeaders(r); Transaction(r.ReadUInt16()); break;
                        case 0x06: Done(0xFD, 0x20, 0); break;
                        default: Error(new SqlError("Unsupported TDS message " + type)); Done(0xFD, 0x02, 0); break;
                    }
                    Send();
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            finally
            {
                m_Engine?.Dispose();
                m_Client.Close();
            }
        }

        private byte[] ReadMessage(out byte type)
        {
            var message = new MemoryStream();
            type = 0;
            while (true)
            {
                byte[] header = ReadExactly(8);
                if (header == null) return null;
                type = header[0];
                int length = (header[2] << 8 | header[3]) - 8;
                byte[] body = ReadExactly(length);
                if (body == null) return null;
                message.Write(body, 0, length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        private byte[] ReadExactly(int count)
        {
            var buffer = new byte[count];
            int done = 0;
            while (done < count)
            {
                int n = m_Stream.Read(buffer, done, count - done);
                if (n <= 0) return null;
                done += n;
            }
            return buffer;
        }

        private void Send()
        {
            byte[] data = m_Out.ToArray();
            m_Out.SetLength(0);
            int chunk = m_PacketSize - 8, id = 1;
            for (int offset = 0; offset < data.Length || offset == 0; offset += chunk)
            {
                int length = Math.Min(chunk, data.Length - offset);
                bool last = offset + length >= data.Length;
                // The SPID field of every reply header is written as 0, whereas SQL Server puts
                // the session's SPID there.
                m_Stream.Write(new byte[] { Reply, (byte)(last ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, (byte)id++, 0 }, 0, 8);
                m_Stream.Write(data, offset, length);
                if (last) break;
            }
            m_Stream.Flush();
        }

        private static void SkipHeaders(BinaryReader r)
        {
            uint total = r.ReadUInt32();
            r.ReadBytes((int)total - 4);
        }

        private void PreLogin()
        {
            // VERSION (6 bytes), ENCRYPTION = 2 (not supported), INSTOPT, THREADID, MARS off
            var w = W;
            byte[] options = { 0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, 0xFF };
            w.Write(options);
            w.Write(new byte[] { 11, 0, 0x0C, 0x38, 0, 0 });
            w.Write((byte)2);
            w.Write((byte)0);
            w.Write(0);
            w.Write((byte)0);
        }

        private void Login(BinaryReader r)
        {
            byte[] login = ((MemoryStream)r.BaseStream).ToArray();
            // Only the packet size and the database name are read from LOGIN7. The user name and
            // password are ignored, so any credentials are accepted, whereas SQL Server
            // authenticates the login.
            int requested = BitConverter.ToInt32(login, 8);
            string database = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), BitConverter.ToUInt16(login, 70) * 2);
            try
            {
                m_Engine = new Engine(m_Folder, database);
            }
            catch (Exception e)
            {
                Error(new SqlError("Cannot open database \"" + database + "\" requested by the login. " + e.Message, 4060));
                Done(0xFD, 0x02, 0);
                return;
            }
            var w = W;
            string name = "SQL Server stand-in";
            w.Write((byte)0xAD);
            w.Write((ushort)(10 + name.Length * 2));
            w.Write((byte)1);
            w.Write(new byte[] { 0x74, 0, 0, 4 });
            BVarChar(name);
            w.Write(new byte[] { 11, 0, 0, 0 });
            EnvChange(1, m_Engine.Database, "master");
            if (requested >= 512 && requested <= 32767)
            {
                EnvChange(4, requested.ToString(), m_PacketSize.ToString());
                m_PacketSize = requested;
            }
            w.Write((byte)0xE3);
            w.Write((ushort)8);
            w.Write((byte)7);
            w.Write((byte)5);
            w.Write(Collation);
            w.Write((byte)0);
            Done(0xFD, 0, 0);
        }

        private void EnvChange(byte type, string value, string old)
        {
            var w = W;
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + 2 * (value.Length + old.Length)));
            w.Write(type);
            BVarChar(value);
            BVarChar(old);
        }

        private void BVarChar(string s)
        {
            var w = W;
            w.Write((byte)s.Length);
            w.Write(Encoding.Unicode.GetBytes(s));
        }

        private void Done(byte token, ushort status, long count, ushort command = 0xC1)
        {
            var w = W;
            w.Write(token);
            w.Write(status);
            w.Write(command);
            w.Write(count);
        }

        private void Error(SqlError e)
        {
            var w = W;
            string message = e.Message.Length > 4000 ? e.Message.Substring(0, 4000) : e.Message;
            // Every ERROR token carries the fixed server name "standin", state 1, class 16 and
            // line number 1, whereas SQL Server fills in the actual server, severity, state and
            // line.
            string server = "standin";
            w.Write((byte)0xAA);
            w.Write((ushort)(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4));
            w.Write(e.Number);
            w.Write((byte)1);
            w.Write((byte)16);
            w.Write((ushort)message.Length);
            w.Write(Encoding.Unicode.GetBytes(message));
            BVarChar(server);
            w.Write((byte)0);
            w.Write(1);
        }

        private void Batch(string sql)
        {
            try
            {
                List<Result> results = m_Engine.ExecuteBatch(sql, new Dictionary<string, object>());
                for (int i = 0; i < results.Count; i++)
                    WriteResult(results[i], 0xFD, i < results.Count - 1);
                if (results.Count == 0)
                    Done(0xFD, 0, 0);
            }
            catch (SqlError e)
            {
                Error(e);
                Done(0xFD, 0x02, 0);
            }
        }

        private void Transaction(ushort request)
        {
            // 5 = begin, 7 = commit, 8 = rollback
            var descriptor = new byte[] { 1, 0, 0, 0, 0, 0, 0, 0 };
            var w = W;
            // Only 5 (begin) and 7 (commit) are told apart. Every other request is handled as a
            // rollback, whereas SQL Server also has other transaction-manager requests.
            if (request == 5) m_Engine.Begin(); else m_Engine.End(request == 7);
            w.Write((byte)0xE3);
            w.Write((ushort)11);
            w.Write((byte)(request == 5 ? 8 : request == 7 ? 9 : 10));
            // The transaction descriptor is always the same 8 bytes, whereas SQL Server gives each
            // transaction its own descriptor.
            if (request == 5) { w.Write((byte)8); w.Write(descriptor); w.Write((byte)0); }
            else { w.Write((byte)0); w.Write((byte)8); w.Write(descriptor); }
            Done(0xFD, 0, 0);
        }

        private void Rpc(BinaryReader r, int length)
        {
            ushort nameLength = r.ReadUInt16();
            // Of the well-known procedure IDs, only 10 is recognised. Any other ID becomes
            // "sp_unknown", whereas SQL Server also runs procedures such as sp_prepare and
            // sp_execute by their IDs.
            string name = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "sp_unknown") : new string(r.ReadChars(nameLength));
            // The RPC option flags are read and ignored.
            r.ReadUInt16();
            var parameters = new List<(string Name, bool Output, byte Type, object Value)>();
            while (r.BaseStream.Position < length)
            {
                string pname = new string(r.ReadChars(r.ReadByte()));
                byte status = r.ReadByte();
                byte type;
                object value = ReadValue(r, out type);
                parameters.Add((pname, (status & 1) != 0, type, value));
            }
            try
            {
                var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                List<Result> results;
                if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    // The second sp_executesql argument, the parameter declarations, is skipped.
                    // Parameters reach the engine by name only, without the declared types that
                    // SQL Server would use.
                    foreach (var p in parameters.Skip(2)) values[p.Name] = p.Value;
                    results = m_Engine.ExecuteBatch((string)parameters[0].Value, values);
                }
                else
                {
                    for (int i = 0; i < parameters.Count; i++) values[parameters[i].Name.Length > 0 ? parameters[i].Name : "@p" + i] = parameters[i].Value;
                    results = m_Engine.ExecuteProcedure(name, values);
                }
                foreach (Result result in results)
                    WriteResult(result, 0xFF, true);
                var w = W;
                w.Write((byte)0x79);
                // The RETURNSTATUS token always carries 0, whereas SQL Server sends the
                // procedure's actual return value.
                w.Write(0);
                foreach (var p in parameters.Where(p => p.Output))
                    ReturnValue(p.Name, p.Type, values.TryGetValue(p.Name, out object v) ? v : DBNull.Value);
                Done(0xFE, 0, 0);
            }
            catch (SqlError e)
            {
                Error(e);
                Done(0xFE, 0x02, 0);
            }
        }

        // ---- values sent by the client ----

        private static object ReadValue(BinaryReader r, out byte type)
        {
            type = r.ReadByte();
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    r.ReadByte();
                    int n = r.ReadByte();
                    if (n == 0) return DBNull.Value;
                    byte[] b = r.ReadBytes(n);
                    switch (type)
                    {
                        case 0x26: return n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b, 0) : n == 4 ? BitConverter.ToInt32(b, 0) : (object)BitConverter.ToInt64(b, 0);
                        case 0x68: return b[0] != 0;
                        case 0x6D: return n == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                        case 0x6E: return n == 4 ? BitConverter.ToInt32(b, 0) / 10000m : ((long)BitConverter.ToInt32(b, 0) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
                        case 0x6F: return n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                                                 : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0));
                        default: return new Guid(b);
                    }
                }
                case 0x6A: case 0x6C:
                {
                    r.ReadByte(); r.ReadByte();
                    byte scale = r.ReadByte();
                    int n = r.ReadByte();
                    if (n == 0) return DBNull.Value;
                    bool positive = r.ReadByte() == 1;
                    byte[] b = r.ReadBytes(n - 1).Concat(new byte[16]).ToArray();
                    return new decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), !positive, scale);
                }
                case 0x28:
                {
                    int n = r.ReadByte();
                    if (n == 0) return DBNull.Value;
                    byte[] b = r.ReadBytes(3);
                    return new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16);
                }
                case 0x29: case 0x2A: case 0x2B:
                {
                    byte scale = r.ReadByte();
                    int n = r.ReadByte();
                    if (n == 0) return DBNull.Value;
                    byte[] b = r.ReadBytes(n).Concat(new byte[8]).ToArray();
                    int timeLength = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long units = 0;
                    for (int i = timeLength - 1; i >= 0; i--) units = units << 8 | b[i];
                    var time = TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
                    if (type == 0x29) return time;
                    var date = new DateTime(1, 1, 1).AddDays(b[timeLength] | b[timeLength + 1] << 8 | b[timeLength + 2] << 16);
                    if (type == 0x2A) return date + time;
                    // The two offset bytes of a datetimeoffset are never read. The value always
                    // comes back with a zero offset, whereas SQL Server keeps the offset the
                    // client sent.
                    return new DateTimeOffset(date + time, TimeSpan.Zero);
                }
                case 0xE7: case 0xA7: case 0xEF: case 0xAF: case 0xA5: case 0xAD:
                {
                    ushort max = r.ReadUInt16();
                    bool text = type != 0xA5 && type != 0xAD;
                    if (text) r.ReadBytes(5);
                    byte[] data;
                    if (max == 0xFFFF)
                    {
                        ulong total = r.ReadUInt64();
                        if (total == ulong.MaxValue) return DBNull.Value;
                        var all = new MemoryStream();
                        for (uint chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32())
                            all.Write(r.ReadBytes((int)chunk), 0, (int)chunk);
                        data = all.ToArray();
                    }
                    else
                    {
                        ushort n = r.ReadUInt16();
                        if (n == 0xFFFF) return DBNull.Value;
                        data = r.ReadBytes(n);
                    }
                    if (!text) return data;
                    return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : Ansi.GetString(data);
                }
                case 0x63: case 0x23: case 0x22:
                {
                    r.ReadInt32();
                    if (type != 0x22) r.ReadBytes(5);
                    int n = r.ReadInt32();
                    if (n == -1) return DBNull.Value;
                    byte[] data = r.ReadBytes(n);
                    return type == 0x63 ? Encoding.Unicode.GetString(data) : type == 0x23 ? Ansi.GetString(data) : (object)data;
                }
                case 0xF0:
                {
                    // a user-defined type (geography): database, schema and type name, then its bytes as PLP
                    for (int i = 0; i < 3; i++) r.ReadChars(r.ReadByte());
                    ulong total = r.ReadUInt64();
                    if (total == ulong.MaxValue) return DBNull.Value;
                    var all = new MemoryStream();
                    for (uint chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32())
                        all.Write(r.ReadBytes((int)chunk), 0, (int)chunk);
                    return all.ToArray();
                }
                default:
                    // An unknown parameter type throws IOException, which Run catches by closing
                    // the connection without an ERROR token, whereas SQL Server answers with an
                    // error message.
                    throw new IOException("Unsupported parameter type " + type);
            }
        }

        // ---- results ----

        private void WriteResult(Result result, byte doneToken, bool more)
        {
            if (result.Columns != null)
            {
                var w = W;
                w.Write((byte)0x81);
                w.Write((ushort)result.Columns.Count);
                foreach (Column c in result.Columns)
                {
                    w.Write(0);
                    w.Write((ushort)0x0009);
                    TypeInfo(c);
                    BVarChar(c.Name);
                }
                // TABNAME and COLINFO follow every result that has a column with a known base
                // table. SQL Server sends them only in browse mode.
                BrowseInfo(result.Columns);
                foreach (object[] row in result.Rows)
                {
                    w.Write((byte)0xD1);
                    for (int i = 0; i < row.Length; i++)
                        Value(result.Columns[i], row[i]);
                }
            }
            Done(doneToken, (ushort)((more ? 1 : 0) | (result.HasCount ? 0x10 : 0)), result.RowCount, (ushort)(result.Columns != null ? 0xC1 : 0xC3));
        }

        /// <summary>In browse mode: TABNAME (the base tables) and COLINFO (each column's table, key and base name).</summary>
        private void BrowseInfo(List<Column> columns)
        {
            var tables = columns.Select(c => c.BaseTable).Where(t => !string.IsNullOrEmpty(t)).Distinct().ToList();
            if (tables.Count == 0)
                return;
            var names = new MemoryStream();
            var n = new BinaryWriter(names, Encoding.Unicode);
            foreach (string table in tables)
            {
                n.Write((byte)1);
                n.Write((ushort)table.Length);
                n.Write(Encoding.Unicode.GetBytes(table));
            }
            var info = new MemoryStream();
            var i = new BinaryWriter(info, Encoding.Unicode);
            for (int k = 0; k < columns.Count; k++)
            {
                Column c = columns[k];
                int table = tables.IndexOf(c.BaseTable) + 1;
                bool renamed = !string.IsNullOrEmpty(c.BaseColumn) && c.BaseColumn != c.Name;
                i.Write((byte)(k + 1));
                i.Write((byte)table);
                i.Write((byte)((table == 0 ? 0x04 : 0) | (c.IsKey ? 0x08 : 0) | (renamed ? 0x20 : 0)));
                if (renamed)
                {
                    i.Write((byte)c.BaseColumn.Length);
                    i.Write(Encoding.Unicode.GetBytes(c.BaseColumn));
                }
            }
            var w = W;
            w.Write((byte)0xA4);
            w.Write((ushort)names.Length);
            w.Write(names.ToArray());
            w.Write((byte)0xA5);
            w.Write((ushort)info.Length);
            w.Write(info.ToArray());
        }

        private void TypeInfo(Column c)
        {
            var w = W;
            switch (c.Kind)
            {
                case ColumnKind.Int: w.Write((byte)0x26); w.Write((byte)c.Size); break;
                case ColumnKind.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                case ColumnKind.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                case ColumnKind.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
                case ColumnKind.Guid: w.Write((byte)0x24); w.Write((byte)16); break;
                case ColumnKind.Decimal: w.Write((byte)0x6A); w.Write((byte)17); w.Write(c.Precision); w.Write(c.Scale); break;
                case ColumnKind.NVarChar: w.Write((byte)0xE7); w.Write((ushort)(c.Max ? 0xFFFF : 8000)); w.Write(Collation); break;
                case ColumnKind.VarBinary: w.Write((byte)0xA5); w.Write((ushort)(c.Max ? 0xFFFF : 8000)); break;
                case ColumnKind.Udt:
                    string clrName = c.UdtType == "geometry" ? "SqlGeometry" : "SqlGeography";
                    string assemblyQualified = "Microsoft.SqlServer.Types." + clrName + ", Microsoft.SqlServer.Types";
                    w.Write((byte)0xF0); w.Write((ushort)0xFFFF);
                    BVarChar(m_Engine.Database); BVarChar("sys"); BVarChar(c.UdtType);
                    w.Write((ushort)assemblyQualified.Length); w.Write(Encoding.Unicode.GetBytes(assemblyQualified));
                    break;
            }
        }

        private void ReturnValue(string name, byte type, object value)
        {
            var w = W;
            var column = new Column { Name = name };
            switch (type)
            {
                // An integer output parameter always comes back as an 8-byte bigint, whatever size
                // the client declared.
                case 0x26: column.Kind = ColumnKind.Int; column.Size = 8; value = value is DBNull ? value : Convert.ToInt64(value); break;
                case 0x68: column.Kind = ColumnKind.Bit; break;
                case 0x6D: column.Kind = ColumnKind.Float; break;
                case 0x6F: column.Kind = ColumnKind.DateTime; break;
                case 0x24: column.Kind = ColumnKind.Guid; break;
                // A decimal output parameter always comes back with scale 8 and the column's
                // default precision, not the precision and scale the client declared.
                case 0x6A: case 0x6C: column.Kind = ColumnKind.Decimal; column.Scale = 8; break;
                case 0xA5: case 0xAD: case 0x22: column.Kind = ColumnKind.VarBinary; column.Max = true; break;
                default: column.Kind = ColumnKind.NVarChar; column.Max = true; break;
            }
            w.Write((byte)0xAC);
            w.Write((ushort)0);
            BVarChar(name);
            w.Write((byte)1);
            w.Write(0);
            w.Write((ushort)0x0009);
            TypeInfo(column);
            Value(column, value);
        }

        private void Value(Column c, object v)
        {
            var w = W;
            bool isNull = v == null || v is DBNull;
            switch (c.Kind)
            {
                case ColumnKind.Int:
                    if (isNull) { w.Write((byte)0); break; }
                    w.Write((byte)c.Size);
                    long n = Convert.ToInt64(v);
                    if (c.Size == 1) w.Write((byte)n); else if (c.Size == 2) w.Write((short)n); else if (c.Size == 4) w.Write((int)n); else w.Write(n);
                    break;
                case ColumnKind.Bit:
                    if (isNull) { w.Write((byte)0); break; }
                    w.Write((byte)1);
                    w.Write((byte)(v is string s ? (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0) : Convert.ToBoolean(v) ? 1 : 0));
                    break;
                case ColumnKind.Float:
                    if (isNull) { w.Write((byte)0); break; }
                    w.Write((byte)8);
                    w.Write(Convert.ToDouble(v, System.Globalization.CultureInfo.InvariantCulture));
                    break;
                case ColumnKind.DateTime:
                    if (isNull) { w.Write((byte)0); break; }
                    DateTime d = v is DateTime dt ? dt : DateTime.Parse(v.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                    w.Write((byte)8);
                    w.Write((int)(d.Date - new DateTime(1900, 1, 1)).TotalDays);
                    w.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                    break;
                case ColumnKind.Guid:
                    if (isNull) { w.Write((byte)0); break; }
                    w.Write((byte)16);
                    w.Write((v is Guid g ? g : v is byte[] gb ? new Guid(gb) : new Guid(v.ToString())).ToByteArray());
                    break;
                case ColumnKind.Decimal:
                    if (isNull) { w.Write((byte)0); break; }
                    decimal m = Math.Round(Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture), c.Scale);
                    decimal whole = Math.Abs(m) * (decimal)Math.Pow(10, c.Scale);
                    int[] bits = decimal.GetBits(decimal.Truncate(whole));
                    w.Write((byte)17);
                    w.Write((byte)(m < 0 ? 0 : 1));
                    w.Write(bits[0]); w.Write(bits[1]); w.Write(bits[2]); w.Write(0);
                    break;
                case ColumnKind.NVarChar:
                case ColumnKind.VarBinary:
                case ColumnKind.Udt:
                    byte[] data = isNull ? null : c.Kind != ColumnKind.NVarChar ? (v as byte[] ?? Encoding.UTF8.GetBytes(v.ToString()))
                        : Encoding.Unicode.GetBytes(v is DateTime t ? t.ToString("yyyy-MM-dd HH:mm:ss.fff") : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                    if (!c.Max)
                    {
                        w.Write((ushort)(data == null ? 0xFFFF : data.Length));
                        if (data != null) w.Write(data);
                    }
                    else if (data == null)
                        w.Write(ulong.MaxValue);
                    else
                    {
                        w.Write((ulong)data.Length);
                        if (data.Length > 0) { w.Write(data.Length); w.Write(data); }
                        w.Write(0);
                    }
                    break;
            }
        }
    }
}
