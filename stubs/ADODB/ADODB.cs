// Stand-in for ADODB (Microsoft ActiveX Data Objects, a COM library that can't be had here): only the members
// that part 063 calls. A Connection takes its provider properties (Data Source, Initial Catalog, User ID,
// Password) and hands on to System.Data.SqlClient; a Recordset is the rows of a SqlDataAdapter, written back
// through a SqlCommandBuilder on Update.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace ADODB
{
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3, adLockBatchOptimistic = 4 }
    public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1 }

    public class Property
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    public class Properties
    {
        private readonly Dictionary<string, Property> _items = new Dictionary<string, Property>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// An unknown name adds a new empty property here instead of failing, as ADO's Properties
        /// collection does for a name it does not hold.
        /// </summary>
        public Property this[object index]
        {
            get
            {
                var name = Convert.ToString(index);
                if (!_items.TryGetValue(name, out var p)) _items[name] = p = new Property { Name = name };
                return p;
            }
        }
        internal object ValueOf(string name) => _items.TryGetValue(name, out var p) ? p.Value : null;
    }

    public class Connection
    {
        internal SqlConnection SqlConnection;
        public string Provider { get; set; }
        public Properties Properties { get; } = new Properties();
        public string ConnectionString { get; set; }

        /// <summary>
        /// Provider is ignored: this stub always connects through SqlClient, while ADO opens the
        /// connection through the OLE DB provider that Provider names.
        /// </summary>
        public void Open()
        {
            var b = new SqlConnectionStringBuilder(ConnectionString ?? string.Empty);
            foreach (var key in new[] { "Data Source", "Initial Catalog", "User ID", "Password" })
                if (Properties.ValueOf(key) != null) b[key] = Convert.ToString(Properties.ValueOf(key));
            SqlConnection = new SqlConnection(b.ConnectionString);
            SqlConnection.Open();
        }

        public void Close() => SqlConnection?.Close();

        public Recordset Execute(string commandText)
        {
            var rs = new Recordset();
            rs.Open(commandText, this);
            return rs;
        }
    }

    public class Recordset
    {
        private SqlDataAdapter _adapter;
        private DataTable _table;
        private int _position;
        private bool _open;
        /// <summary>Fields of the current row that AppendChunk has written since the row was reached: the first call replaces the value.</summary>
        internal readonly HashSet<string> Appended = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public void Open(object source, object activeConnection, CursorTypeEnum cursorType = CursorTypeEnum.adOpenForwardOnly, LockTypeEnum lockType = LockTypeEnum.adLockReadOnly)
        {
            _adapter = new SqlDataAdapter(Convert.ToString(source), ((Connection)activeConnection).SqlConnection);
            if (lockType != LockTypeEnum.adLockReadOnly && lockType != LockTypeEnum.adLockUnspecified) new SqlCommandBuilder(_adapter);
            _table = new DataTable();
            _adapter.FillSchema(_table, SchemaType.Source);
            _adapter.Fill(_table);
            _position = 0;
            _open = true;
        }

        public int State => (int)(_open ? ObjectStateEnum.adStateOpen : ObjectStateEnum.adStateClosed);

        public bool EOF => _table == null || _position >= _table.Rows.Count;
        public bool BOF => _table == null || _table.Rows.Count == 0;
        public void MoveNext() { _position++; Appended.Clear(); }
        public Fields Fields => new Fields(this, _table.Rows[_position]);

        public void AddNew()
        {
            _table.Rows.Add(_table.NewRow());
            _position = _table.Rows.Count - 1;
            Appended.Clear();
        }

        public void Update() { _adapter.Update(_table); Appended.Clear(); }
        public void Close() { _table = null; _adapter?.Dispose(); _open = false; }
    }

    public class Fields
    {
        private readonly Recordset _owner;
        private readonly DataRow _row;
        internal Fields(Recordset owner, DataRow row) { _owner = owner; _row = row; }
        public Field this[object index] => new Field(_owner, _row, Convert.ToString(index));
    }

    public class Field
    {
        private readonly Recordset _owner;
        private readonly DataRow _row;
        private readonly string _name;
        internal Field(Recordset owner, DataRow row, string name) { _owner = owner; _row = row; _name = name; }

        public string Name => _name;
        public object Value { get => _row[_name]; set => _row[_name] = value ?? DBNull.Value; }

        public int ActualSize => _row[_name] is byte[] b ? b.Length : _row[_name] is string s ? s.Length : 0;

        /// <summary>
        /// Each call returns the field's bytes from the start, unlike ADO, where each further
        /// GetChunk call on the same field goes on from where the last one ended.
        /// </summary>
        public object GetChunk(int length)
        {
            var b = _row[_name] as byte[] ?? new byte[0];
            var chunk = new byte[Math.Min(length, b.Length)];
            Array.Copy(b, chunk, chunk.Length);
            return chunk;
        }

        public void AppendChunk(object data)
        {
            var old = _owner.Appended.Add(_name) ? new byte[0] : (byte[])_row[_name];
            var add = (byte[])data;
            var all = new byte[old.Length + add.Length];
            old.CopyTo(all, 0);
            add.CopyTo(all, old.Length);
            _row[_name] = all;
        }
    }
}
