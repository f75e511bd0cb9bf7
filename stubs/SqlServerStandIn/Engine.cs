// Part of the SQL Server stand-in: runs the statements of one client connection on the SQLite database file
// of its catalog, and keeps stored procedures.
//
// A stored procedure is created as in SQL Server, alone in its batch:
//   CREATE PROCEDURE [dbo].[Name] @First int, @Second nvarchar(50) = NULL, @Result int OUTPUT AS
//   <statements separated by ';', in the SQL that this stand-in runs (T-SQL forms of Translator.cs, SQLite otherwise)>
// Its text is kept in the table StandInProcedure; a call runs its statements with the call's parameters (and the
// declared defaults). An OUTPUT parameter gets the first column of the last row that a statement
// "SELECT <value> AS @Result [FROM ...]" returns (that statement gives no result set). A batch calls one with
// EXEC [[catalog].[dbo].]Name <value>, @Second = <value>, ... (literals, NULL or the batch's parameters; unnamed ones
// by position); a procedure of another catalog runs in that catalog.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public enum ColumnKind { Int, Bit, Float, DateTime, NVarChar, VarBinary, Guid, Decimal, Udt }

    public class Column
    {
        public string Name;
        public ColumnKind Kind;
        public int Size = 4;       // bytes of an Int
        public bool Max;           // nvarchar(max) / varbinary(max)
        public byte Precision = 38, Scale;
        public string UdtType;     // geography / geometry: a CLR type of Microsoft.SqlServer.Types
        public string BaseTable, BaseColumn;   // browse mode (SET NO_BROWSETABLE ON, how SqlCommandBuilder asks for key info)
        public bool IsKey;
    }

    /// <summary>What one statement gave: a result set (Columns set) or a count of rows changed.</summary>
    public class Result
    {
        public List<Column> Columns;
        public List<object[]> Rows = new List<object[]>();
        public long RowCount;
        public bool HasCount;
    }

    public class SqlError : Exception
    {
        public int Number;
        public SqlError(string message, int number = 50000) : base(message) { Number = number; }
    }

    public class Engine : IDisposable
    {
        private readonly string m_Folder;
        private SqliteConnection m_Connection;
        private SqliteTransaction m_Transaction;

        static Engine()
        {
            SqliteFunction.RegisterFunction(typeof(GeographyToString));
        }

        public Engine(string folder, string database)
        {
            m_Folder = folder;
            Use(database);
        }

        public string Database { get; private set; }

        /// <summary>SET NO_BROWSETABLE ON: result columns name their table and key (SqlClient's CommandBehavior.KeyInfo).</summary>
        public bool Browse { get; private set; }

        public void Use(string database)
        {
            if (string.IsNullOrEmpty(database))
                database = "master";
            m_Connection?.Dispose();
            Database = database;
            // A catalog with no file gets a new, empty SQLite file when the connection opens, so
            // USE of an unknown database succeeds here, whereas SQL Server refuses it with an
            // error.
            m_Connection = new SqliteConnection("Data Source=" + Path.Combine(m_Folder, database + ".sqlite") + ";Version=3;");
            m_Connection.Open();
            Run("PRAGMA busy_timeout = 10000", null);
            Run("CREATE TABLE IF NOT EXISTS StandInProcedure (Name TEXT PRIMARY KEY COLLATE NOCASE, Text TEXT)", null);
        }

        /// <summary>
        /// A second Begin while a transaction is open does nothing, and one End commits or rolls
        /// back all of it; SQL Server instead counts nested BEGIN TRANSACTION statements and
        /// commits only at the outermost COMMIT.
        /// </summary>
        public void Begin() { if (m_Transaction == null) m_Transaction = m_Connection.BeginTransaction(); }

        public void End(bool commit)
        {
            if (m_Transaction == null) return;
            if (commit) m_Transaction.Commit(); else m_Transaction.Rollback();
            m_Transaction = null;
        }

        /// <summary>Runs a batch of statements separated by ';'.</summary>
        public List<Result> ExecuteBatch(string batch, IDictionary<string, object> parameters)
        {
            var results = new List<Result>();
            Match create = Regex.Match(batch, @"^(\s*(--[^\n]*\n|/\*.*?\*/))*\s*(?<create>CREATE\s+PROC(EDURE)?\s+(\[?dbo\]?\.)?\[?(?<name>\w+)\]?)", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (create.Success)
            {
                Run("INSERT OR REPLACE INTO StandInProcedure (Name, Text) VALUES (@Name, @Text)",
                    new Dictionary<string, object> { { "@Name", create.Groups["name"].Value }, { "@Text", batch.Substring(create.Groups["create"].Index) } });
                return results;
            }
            foreach (string statement in Translator.SplitStatements(batch))
            {
                Match use = Regex.Match(statement, @"^\s*USE\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase);
                if (use.Success) { Use(use.Groups[1].Value); continue; }
                Match browse = Regex.Match(statement, @"^\s*SET\s+NO_BROWSETABLE\s+(ON|OFF)\s*$", RegexOptions.IgnoreCase);
                if (browse.Success) { Browse = browse.Groups[1].Value.ToUpperInvariant() == "ON"; continue; }
                // These SET options are accepted and have no effect: after SET NOCOUNT ON the
                // results still carry row counts, and SET XACT_ABORT changes nothing, whereas SQL
                // Server honours both.
                if (Regex.IsMatch(statement, @"^\s*SET\s+(FMTONLY|NOCOUNT|ANSI_\w+|QUOTED_IDENTIFIER|ARITHABORT|XACT_ABORT|DATEFORMAT|TEXTSIZE|TRANSACTION)\b", RegexOptions.IgnoreCase))
                    continue;
                // A database is detached by taking its file out of the folder (122's removal of old
                // data sets); single-user and offline states mean nothing here.
                if (Regex.IsMatch(statement, @"^\s*ALTER\s+DATABASE\s+\S+\s+SET\s+(SINGLE_USER|MULTI_USER|OFFLINE|ONLINE)\b", RegexOptions.IgnoreCase))
                    continue;
                Match detach = Regex.Match(statement, @"^\s*EXEC(UTE)?\s+(\[?dbo\]?\.)?sp_detach_db\s+(@dbname\s*=\s*)?(N?'|\[)(?<name>[^\]']+)", RegexOptions.IgnoreCase);
                if (detach.Success)
                {
                    Detach(detach.Groups["name"].Value);
                    continue;
                }
                Match exec = Regex.Match(statement, @"^\s*EXEC(UTE)?\s+(?<name>(\[?\w+\]?\s*\.\s*){0,2}\[?\w+\]?)(?<args>.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (exec.Success)
                {
                    results.AddRange(ExecuteProcedure(exec.Groups["name"].Value, Arguments(exec.Groups["args"].Value, parameters)));
                    continue;
                }
                Match ifElse = Translator.IfElse.Match(statement);
                if (ifElse.Success)
                {
                    var test = Run("SELECT CASE WHEN " + Translator.Translate(ifElse.Groups["cond"].Value) + " THEN 1 ELSE 0 END", parameters);
                    bool holds = Convert.ToInt32(test.Rows[0][0]) == 1;
                    results.AddRange(ExecuteBatch(holds ? ifElse.Groups["then"].Value : ifElse.Groups["else"].Value, parameters));
                    continue;
                }
                results.Add(Run(Translator.Translate(Catalogs(statement)), parameters));
            }
            return results;
        }

        /// <summary>
        /// Three-part names [catalog].[dbo].[table]: the current catalog's are left as the table, another catalog's file is
        /// attached under its name.
        /// </summary>
        private string Catalogs(string statement)
        {
            return Regex.Replace(statement, @"(\[(?<name>\w+)\]|\b(?<name>\w+))\s*\.\s*\[?dbo\]?\s*\.", m =>
            {
                string name = m.Groups["name"].Value;
                if (name.Equals(Database, StringComparison.OrdinalIgnoreCase))
                    return "";
                if (Run("SELECT 1 FROM pragma_database_list WHERE name = @Name COLLATE NOCASE", new Dictionary<string, object> { { "@Name", name } }).Rows.Count == 0)
                    Run("ATTACH DATABASE @File AS " + name, new Dictionary<string, object> { { "@File", Path.Combine(m_Folder, name + ".sqlite") } });
                return name + ".";
            }, RegexOptions.IgnoreCase);
        }

        private void Detach(string database)
        {
            string file = Path.Combine(m_Folder, database + ".sqlite");
            if (!File.Exists(file))
                throw new SqlError("The database '" + database + "' does not exist.", 15010);
            if (string.Equals(database, Database, StringComparison.OrdinalIgnoreCase))
                Use("master");
            // SQL Server's sp_detach_db leaves the data files on disk; here the file is deleted,
            // so its data cannot be attached again.
            File.Delete(file);
        }

        /// <summary>
        /// The arguments of EXEC name a, @p = b, ...: literals, NULL or the batch's parameters; an unnamed one is
        /// @p0, @p1, ... by its position.
        /// </summary>
        private static Dictionary<string, object> Arguments(string text, IDictionary<string, object> parameters)
        {
            var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            int position = 0;
            foreach (Match a in Regex.Matches(text, @"\G\s*,?\s*((?<name>@\w+)\s*=\s*)?(N?'(?<text>(?:[^']|'')*)'|(?<value>[^,\s]+))", RegexOptions.IgnoreCase))
            {
                string v = a.Groups["value"].Value;
                object value = a.Groups["text"].Success ? a.Groups["text"].Value.Replace("''", "'")
                    : v.Equals("NULL", StringComparison.OrdinalIgnoreCase) ? DBNull.Value
                    : v.StartsWith("@") ? (parameters.TryGetValue(v, out object p) ? p : DBNull.Value)
                    : long.TryParse(v, NumberStyles.Integer, CultureInfo.InvariantCulture, out long l) ? l
                    : double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? (object)d : v;
                values[a.Groups["name"].Success ? a.Groups["name"].Value : "@p" + position] = value;
                position++;
            }
            return values;
        }

        /// <summary>
        /// Runs a stored procedure kept by CREATE PROCEDURE; output parameters are set in <paramref name="parameters"/>.
        /// A procedure named [catalog].[dbo].[name] of another catalog runs in that catalog.
        /// </summary>
        public List<Result> ExecuteProcedure(string name, IDictionary<string, object> parameters)
        {
            string[] parts = Regex.Split(name.Trim(), @"\s*\.\s*").Select(part => part.Trim('[', ']')).ToArray();
            if (parts.Length == 3 && parts[0].Length > 0 && !parts[0].Equals(Database, StringComparison.OrdinalIgnoreCase))
                using (var other = new Engine(m_Folder, parts[0]))
                    return other.ExecuteProcedure(parts[2], parameters);
            name = Regex.Replace(name, @"^(\[?\w+\]?\.)*\[?|\]$", "");
            var found = Run("SELECT Text FROM StandInProcedure WHERE Name = @Name", new Dictionary<string, object> { { "@Name", name } });
            if (found.Rows.Count == 0)
                throw new SqlError("Could not find stored procedure '" + name + "'.", 2812);
            string text = (string)found.Rows[0][0];
            Match head = Regex.Match(text, @"^\s*CREATE\s+PROC(EDURE)?\s+\S+(?<params>.*?)\bAS\b(?<body>.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            var values = new Dictionary<string, object>(parameters, StringComparer.OrdinalIgnoreCase);
            var outputs = new List<string>();
            int position = 0;
            foreach (Match p in Regex.Matches(head.Groups["params"].Value, @"(?<name>@\w+)\s+[\w\.]+(\s*\([^)]*\))?(\s*=\s*(?<def>'[^']*'|[-\w\.]+))?(?<out>\s+OUT(PUT)?)?", RegexOptions.IgnoreCase))
            {
                string pname = p.Groups["name"].Value;
                // an argument given by position
                if (!values.ContainsKey(pname) && values.TryGetValue("@p" + position, out object given))
                    values[pname] = given;
                position++;
                if (!values.ContainsKey(pname))
                    values[pname] = !p.Groups["def"].Success || p.Groups["def"].Value.Equals("NULL", StringComparison.OrdinalIgnoreCase) ? (object)DBNull.Value : p.Groups["def"].Value.Trim('\'');
                if (p.Groups["out"].Success)
                    outputs.Add(pname);
            }
            string body = Regex.Replace(head.Groups["body"].Value.Trim(), @"^BEGIN\b(.*)\bEND\s*;?$", "$1", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            var results = new List<Result>();
            foreach (string statement in Translator.SplitStatements(body))
            {
                Match assign = Regex.Match(statement, @"^(?<select>\s*SELECT\b.*?)\bAS\s+(?<var>@\w+)\b(?<rest>.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (assign.Success && outputs.Contains(assign.Groups["var"].Value, StringComparer.OrdinalIgnoreCase))
                {
                    var r = ExecuteBatch(assign.Groups["select"].Value + " AS OutputValue " + assign.Groups["rest"].Value, values).LastOrDefault();
                    values[assign.Groups["var"].Value] = r != null && r.Rows.Count > 0 ? r.Rows[r.Rows.Count - 1][0] : DBNull.Value;
                    continue;
                }
                results.AddRange(ExecuteBatch(statement, values));
            }
            foreach (string output in outputs)
            {
                string key = parameters.Keys.FirstOrDefault(k => k.Equals(output, StringComparison.OrdinalIgnoreCase));
                if (key != null)
                    parameters[key] = values[output];
            }
            return results;
        }

        /// <summary>Runs one SQLite statement; the parameters that it names are bound.</summary>
        private Result Run(string sql, IDictionary<string, object> parameters)
        {
            var result = new Result();
            try
            {
                using (var command = new SqliteCommand(sql, m_Connection, m_Transaction))
                {
                    if (parameters != null)
                        foreach (var p in parameters)
                        {
                            Match used = Regex.Match(sql, Regex.Escape(p.Key) + @"\b", RegexOptions.IgnoreCase);
                            if (used.Success)
                                command.Parameters.Add(new SqliteParameter(used.Value, ToSqlite(p.Value)));
                        }
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        if (reader.FieldCount > 0)
                        {
                            DataTable schema = Browse ? reader.GetSchemaTable() : null;
                            while (reader.Read())
                            {
                                var row = new object[reader.FieldCount];
                                for (int i = 0; i < row.Length; i++)
                                    row[i] = reader.IsDBNull(i) ? DBNull.Value : reader.GetValue(i);
                                result.Rows.Add(row);
                            }
                            result.Columns = new List<Column>();
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                Column column = TypeOf(reader.GetName(i), Declared(reader, i), result.Rows.Select(r => r[i]));
                                if (schema != null)
                                {
                                    column.BaseTable = schema.Rows[i]["BaseTableName"] as string;
                                    column.BaseColumn = schema.Rows[i]["BaseColumnName"] as string;
                                    column.IsKey = schema.Rows[i]["IsKey"] is bool key && key;
                                }
                                result.Columns.Add(column);
                            }
                            result.RowCount = result.Rows.Count;
                        }
                        else
                            result.RowCount = Math.Max(0, reader.RecordsAffected);
                        result.HasCount = result.Columns != null || Regex.IsMatch(sql, @"^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase);
                    }
                }
            }
            catch (SqliteException e)
            {
                // Every SQLite failure comes out as error number 50000 with the failing statement
                // appended, not with the number and message SQL Server gives for the same fault.
                throw new SqlError(e.Message + " [" + sql + "]");
            }
            return result;
        }

        private static object ToSqlite(object value)
        {
            if (value is bool b) return b ? 1 : 0;
            if (value is DateTime d) return d.ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture);
            if (value is Guid g) return g.ToString();
            return value ?? DBNull.Value;
        }

        private static string Declared(SqliteDataReader reader, int i)
        {
            try { return reader.GetDataTypeName(i) ?? ""; }
            catch (Exception) { return ""; }
        }

        /// <summary>The SQL Server type a column is sent as: from its declared type, else from its values.</summary>
        private static Column TypeOf(string name, string declared, IEnumerable<object> values)
        {
            var column = new Column { Name = name };
            string type = Regex.Match(declared.ToLowerInvariant(), @"^\s*(\w+)").Groups[1].Value;
            switch (type)
            {
                case "int": case "integer": column.Kind = ColumnKind.Int; break;
                case "bigint": column.Kind = ColumnKind.Int; column.Size = 8; break;
                case "smallint": column.Kind = ColumnKind.Int; column.Size = 2; break;
                case "tinyint": column.Kind = ColumnKind.Int; column.Size = 1; break;
                case "bit": case "boolean": column.Kind = ColumnKind.Bit; break;
                case "float": case "real": case "double": column.Kind = ColumnKind.Float; break;
                case "decimal": case "numeric": case "money":
                    column.Kind = ColumnKind.Decimal;
                    // Only the scale is read from decimal(p,s), and Precision keeps 38, whereas
                    // SQL Server reports the declared precision, such as 10 for decimal(10,2).
                    Match ps = Regex.Match(declared, @"\(\s*(\d+)\s*,\s*(\d+)\s*\)");
                    column.Scale = (byte)(ps.Success ? int.Parse(ps.Groups[2].Value) : type == "money" ? 4 : 0);
                    break;
                // date, datetime2 and smalldatetime all go out as the one DateTime kind, whereas
                // SQL Server reports each as its own type with its own range and precision.
                case "datetime": case "datetime2": case "date": case "smalldatetime": column.Kind = ColumnKind.DateTime; break;
                case "uniqueidentifier": column.Kind = ColumnKind.Guid; break;
                case "geography": case "geometry":
                    column.Kind = ColumnKind.Udt; column.Max = true; column.UdtType = type; break;
                // binary(n) and image are sent as varbinary(max), not as the fixed-length binary
                // of n bytes that SQL Server reports.
                case "varbinary": case "binary": case "image": case "blob":
                    column.Kind = ColumnKind.VarBinary; column.Max = true; break;
                case "nvarchar": case "varchar": case "nchar": case "char": case "text": case "ntext": case "xml":
                    column.Kind = ColumnKind.NVarChar;
                    column.Max = type.EndsWith("text") || type == "xml" || declared.ToLowerInvariant().Contains("max");
                    break;
                default:
                    object sample = values.FirstOrDefault(v => !(v is DBNull));
                    if (sample is long || sample is int || sample is short || sample is byte)
                    {
                        column.Kind = ColumnKind.Int;
                        if (values.Any(v => !(v is DBNull) && (Convert.ToInt64(v) > int.MaxValue || Convert.ToInt64(v) < int.MinValue)))
                            column.Size = 8;
                    }
                    else if (sample is double || sample is float) column.Kind = ColumnKind.Float;
                    else if (sample is decimal) { column.Kind = ColumnKind.Decimal; column.Scale = 8; }
                    else if (sample is bool) column.Kind = ColumnKind.Bit;
                    else if (sample is DateTime) column.Kind = ColumnKind.DateTime;
                    else if (sample is Guid) column.Kind = ColumnKind.Guid;
                    else if (sample is byte[]) { column.Kind = ColumnKind.VarBinary; column.Max = true; }
                    else column.Kind = ColumnKind.NVarChar;
                    break;
            }
            if (column.Kind == ColumnKind.NVarChar && values.Any(v => v is string s && s.Length > 4000))
                column.Max = true;
            return column;
        }

        public void Dispose()
        {
            m_Connection?.Dispose();
        }
    }
}
