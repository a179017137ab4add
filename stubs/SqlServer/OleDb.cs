// Stand-in for System.Data.OleDb over SQL Server (Provider=SQLOLEDB): the same classes and members the
// code calls, handing each statement to PostgreSQL 15 through Npgsql after TSql.Translate has turned
// the T-SQL into PostgreSQL. Projects use these through OleDbShim.vb / OleDbShim.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using Npgsql;
using NpgsqlTypes;

namespace SqlServer
{
    public enum OleDbType { Empty = 0, SmallInt = 2, Integer = 3, Single = 4, Double = 5, Currency = 6, Date = 7, BSTR = 8, Boolean = 11, Variant = 12, Decimal = 14, TinyInt = 16, BigInt = 20, Binary = 128, Char = 129, WChar = 130, Numeric = 131, DBDate = 133, DBTimeStamp = 135, VarChar = 200, LongVarChar = 201, VarWChar = 202, LongVarWChar = 203, VarBinary = 204 }

    public class OleDbException : DbException
    {
        public OleDbException(string message, Exception inner) : base(message, inner) { }
    }

    public class OleDbConnection : DbConnection, ICloneable
    {
        string _cs = "";
        internal NpgsqlConnection Pg;
        internal TSql.Session Session = new TSql.Session();

        public OleDbConnection() { }
        public OleDbConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString { get { return _cs; } set { _cs = value ?? ""; } }
        public override string Database { get { return Pg != null ? Pg.Database : ""; } }
        public override string DataSource { get { return Pg != null ? Pg.Host : ""; } }
        /// <summary>
        /// The version is fixed here, whereas OleDbConnection.ServerVersion reports the version of
        /// the server it is connected to.
        /// </summary>
        public override string ServerVersion { get { return "08.00.0000"; } }
        /// <summary>
        /// Open only while the Npgsql connection is open. The Broken and Connecting states of the
        /// real connection are reported as Closed.
        /// </summary>
        public override ConnectionState State { get { return Pg != null && Pg.State == ConnectionState.Open ? ConnectionState.Open : ConnectionState.Closed; } }
        /// <summary>
        /// Always "SQLOLEDB", whatever the connection string says, whereas OleDbConnection.Provider
        /// returns the Provider keyword of its connection string.
        /// </summary>
        public string Provider { get { return "SQLOLEDB"; } }

        // OLE DB keywords -> Npgsql: Data Source (host[\instance][,port]), Initial Catalog, User ID, Password,
        // Integrated Security (connects as the local role sa). Other keywords (Provider, Current Language...) are ignored.
        public static string ToNpgsql(string oledb)
        {
            var b = new DbConnectionStringBuilder();
            b.ConnectionString = oledb;
            Func<string, string> get = k => b.ContainsKey(k) ? Convert.ToString(b[k]) : null;
            string host = get("Data Source") ?? get("Server") ?? "localhost";
            host = host.Split('\\', ',')[0].Trim();
            if (host == "" || host == "." || host == "(local)" || host.Equals("(localdb)", StringComparison.OrdinalIgnoreCase)) host = "localhost";
            string db = (get("Initial Catalog") ?? get("Database") ?? "torlerio").ToLowerInvariant();
            string user = get("User ID") ?? get("UID");
            string pass = get("Password") ?? get("PWD");
            string integ = get("Integrated Security") ?? get("Trusted_Connection");
            if (string.IsNullOrEmpty(user) || (integ != null && !integ.Equals("false", StringComparison.OrdinalIgnoreCase) && !integ.Equals("no", StringComparison.OrdinalIgnoreCase)))
            { user = "sa"; pass = "torlerio"; }
            var n = new NpgsqlConnectionStringBuilder { Host = host, Port = 5432, Database = db, Username = user, Password = pass ?? "", Enlist = false, Timeout = 15 };
            return n.ConnectionString;
        }

        public override void Open()
        {
            if (State == ConnectionState.Open) throw new InvalidOperationException("The connection is already open.");
            if (_cs.Trim() == "") throw new InvalidOperationException("The ConnectionString property has not been initialized.");
            Pg = new NpgsqlConnection(ToNpgsql(_cs));
            Session = new TSql.Session();
            try { Pg.Open(); }
            catch (Exception e) { Pg.Dispose(); Pg = null; throw new OleDbException(e.Message, e); }
            if (!_namesLoaded)
            {
                _namesLoaded = true;
                var names = new List<string>();
                try { using (var c = new NpgsqlCommand("SELECT name FROM compat_names", Pg)) using (var r = c.ExecuteReader()) while (r.Read()) names.Add(r.GetString(0)); }
                catch (PostgresException) { }
                TSql.SetSchemaNames(names);
            }
        }
        static bool _namesLoaded;

        public override void Close()
        {
            if (Pg == null) return;
            Pg.Dispose();
            Pg = null;
        }

        protected override void Dispose(bool disposing) { if (disposing) Close(); base.Dispose(disposing); }

        public new OleDbTransaction BeginTransaction() { return (OleDbTransaction)BeginDbTransaction(IsolationLevel.Unspecified); }
        public new OleDbTransaction BeginTransaction(IsolationLevel level) { return (OleDbTransaction)BeginDbTransaction(level); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            // ReadUncommitted, Unspecified and Chaos all become ReadCommitted. Over SQL Server,
            // OleDbConnection would run ReadUncommitted as dirty reads.
            if (isolationLevel == IsolationLevel.ReadUncommitted || isolationLevel == IsolationLevel.Unspecified || isolationLevel == IsolationLevel.Chaos) isolationLevel = IsolationLevel.ReadCommitted;
            // Nothing checks that the connection is open first. On a closed connection Pg is null,
            // so this throws NullReferenceException, where OleDbConnection throws
            // InvalidOperationException.
            return new OleDbTransaction(this, Pg.BeginTransaction(isolationLevel));
        }
        public new OleDbCommand CreateCommand() { return new OleDbCommand("", this); }
        protected override DbCommand CreateDbCommand() { return CreateCommand(); }
        public override void ChangeDatabase(string databaseName) { Pg.ChangeDatabase(databaseName.ToLowerInvariant()); }
        public object Clone() { return new OleDbConnection(_cs); }
    }

    public class OleDbTransaction : DbTransaction
    {
        readonly OleDbConnection _conn;
        internal readonly NpgsqlTransaction Pg;
        internal OleDbTransaction(OleDbConnection c, NpgsqlTransaction t) { _conn = c; Pg = t; }
        public new OleDbConnection Connection { get { return _conn; } }
        protected override DbConnection DbConnection { get { return _conn; } }
        public override IsolationLevel IsolationLevel { get { return Pg.IsolationLevel; } }
        public override void Commit() { Pg.Commit(); }
        public override void Rollback() { Pg.Rollback(); }
        protected override void Dispose(bool disposing) { if (disposing) Pg.Dispose(); base.Dispose(disposing); }
    }

    public class OleDbParameter : DbParameter, ICloneable
    {
        public OleDbParameter() { }
        public OleDbParameter(string name, object value) { ParameterName = name; Value = value; }
        public OleDbParameter(string name, OleDbType type) { ParameterName = name; OleDbType = type; }
        public OleDbParameter(string name, OleDbType type, int size) : this(name, type) { Size = size; }
        public OleDbParameter(string name, OleDbType type, int size, string sourceColumn) : this(name, type, size) { SourceColumn = sourceColumn; }
        /// <summary>
        /// OleDbType and DbType are separate properties here and neither is inferred from Value. In
        /// OleDbParameter, setting one sets the other, and an unset type follows the value.
        /// </summary>
        public OleDbType OleDbType { get; set; }
        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public override void ResetDbType() { DbType = DbType.String; }
        public object Clone() { var p = (OleDbParameter)MemberwiseClone(); return p; }

        // The value goes to PostgreSQL untyped (as a quoted literal would), so the server converts it
        // to the column's type the way SQL Server converts implicitly.
        internal NpgsqlParameter ToNpgsql(string name)
        {
            var p = new NpgsqlParameter { ParameterName = name };
            object v = Value;
            if (v == null || v is DBNull) { p.Value = DBNull.Value; p.NpgsqlDbType = NpgsqlDbType.Unknown; return p; }
            if (v is byte[]) { p.NpgsqlDbType = NpgsqlDbType.Bytea; p.Value = v; return p; }
            string s;
            if (v is bool) s = (bool)v ? "1" : "0";
            else if (v is DateTime) s = ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
            else if (v is Guid) s = v.ToString();
            else if (v is IFormattable) s = ((IFormattable)v).ToString(null, CultureInfo.InvariantCulture);
            else s = Convert.ToString(v, CultureInfo.CurrentCulture);
            p.Value = s;
            p.NpgsqlDbType = NpgsqlDbType.Unknown;
            return p;
        }
    }

    public class OleDbParameterCollection : DbParameterCollection
    {
        readonly List<OleDbParameter> _l = new List<OleDbParameter>();
        public OleDbParameter AddWithValue(string name, object value) { var p = new OleDbParameter(name, value); _l.Add(p); return p; }
        public OleDbParameter Add(OleDbParameter p) { _l.Add(p); return p; }
        public OleDbParameter Add(string name, object value) { return AddWithValue(name, value); }
        public OleDbParameter Add(string name, OleDbType type) { return Add(new OleDbParameter(name, type)); }
        public OleDbParameter Add(string name, OleDbType type, int size) { return Add(new OleDbParameter(name, type, size)); }
        public OleDbParameter Add(string name, OleDbType type, int size, string sourceColumn) { return Add(new OleDbParameter(name, type, size, sourceColumn)); }
        public override int Add(object value) { _l.Add((OleDbParameter)value); return _l.Count - 1; }
        public override void AddRange(Array values) { foreach (object o in values) Add(o); }
        public override void Clear() { _l.Clear(); }
        public override bool Contains(object value) { return _l.Contains(value as OleDbParameter); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)_l).CopyTo(array, index); }
        public override int Count { get { return _l.Count; } }
        public override IEnumerator GetEnumerator() { return _l.GetEnumerator(); }
        public override int IndexOf(object value) { return _l.IndexOf(value as OleDbParameter); }
        public override int IndexOf(string name) { return _l.FindIndex(p => string.Equals(p.ParameterName, name, StringComparison.OrdinalIgnoreCase)); }
        public override void Insert(int index, object value) { _l.Insert(index, (OleDbParameter)value); }
        public override bool IsFixedSize { get { return false; } }
        public override bool IsReadOnly { get { return false; } }
        public override bool IsSynchronized { get { return false; } }
        public override void Remove(object value) { _l.Remove(value as OleDbParameter); }
        public override void RemoveAt(int index) { _l.RemoveAt(index); }
        public override void RemoveAt(string name) { _l.RemoveAt(IndexOf(name)); }
        public override object SyncRoot { get { return _l; } }
        protected override DbParameter GetParameter(int index) { return _l[index]; }
        protected override DbParameter GetParameter(string name) { return _l[IndexOf(name)]; }
        protected override void SetParameter(int index, DbParameter value) { _l[index] = (OleDbParameter)value; }
        protected override void SetParameter(string name, DbParameter value) { _l[IndexOf(name)] = (OleDbParameter)value; }
        public new OleDbParameter this[int index] { get { return _l[index]; } set { _l[index] = value; } }
        /// <summary>
        /// A name not in the collection gives IndexOf -1, so the list throws
        /// ArgumentOutOfRangeException. OleDbParameterCollection throws IndexOutOfRangeException
        /// for an unknown name.
        /// </summary>
        public new OleDbParameter this[string name] { get { return _l[IndexOf(name)]; } set { _l[IndexOf(name)] = value; } }
    }

    public class OleDbCommand : DbCommand, ICloneable
    {
        OleDbConnection _conn;
        OleDbTransaction _tx;
        readonly OleDbParameterCollection _params = new OleDbParameterCollection();

        public OleDbCommand() { }
        public OleDbCommand(string cmdText) { CommandText = cmdText; }
        public OleDbCommand(string cmdText, OleDbConnection connection) { CommandText = cmdText; _conn = connection; }
        public OleDbCommand(string cmdText, OleDbConnection connection, OleDbTransaction transaction) : this(cmdText, connection) { _tx = transaction; }

        public override string CommandText { get; set; } = "";
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        public new OleDbConnection Connection { get { return _conn; } set { _conn = value; } }
        protected override DbConnection DbConnection { get { return _conn; } set { _conn = (OleDbConnection)value; } }
        public new OleDbTransaction Transaction { get { return _tx; } set { _tx = value; } }
        protected override DbTransaction DbTransaction { get { return _tx; } set { _tx = (OleDbTransaction)value; } }
        public new OleDbParameterCollection Parameters { get { return _params; } }
        protected override DbParameterCollection DbParameterCollection { get { return _params; } }
        /// <summary>
        /// Cancel and Prepare do nothing here. OleDbCommand asks the provider to cancel a running
        /// command or to prepare the statement.
        /// </summary>
        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new OleDbParameter(); }
        public new OleDbParameter CreateParameter() { return new OleDbParameter(); }
        public object Clone() { var c = new OleDbCommand(CommandText, _conn, _tx) { CommandTimeout = CommandTimeout }; foreach (OleDbParameter p in _params) c._params.Add((OleDbParameter)p.Clone()); return c; }

        NpgsqlCommand Pg(string sql)
        {
            var c = new NpgsqlCommand(sql, _conn.Pg);
            c.CommandTimeout = CommandTimeout;
            if (_tx != null) c.Transaction = _tx.Pg;
            foreach (int k in TSql.ParamNumbers(sql)) if (k <= _params.Count) c.Parameters.Add(_params[k - 1].ToNpgsql("p" + k));
            return c;
        }

        // Runs every translated statement but the last; returns the last (null when there is none to run).
        string RunPrefix()
        {
            // The message names ExecuteNonQuery even when ExecuteScalar or ExecuteReader called
            // this. OleDbCommand puts the calling method's name in this message.
            if (_conn == null || _conn.State != ConnectionState.Open) throw new InvalidOperationException("ExecuteNonQuery: Connection property has not been initialized or is not open.");
            List<string> stmts;
            try { stmts = TSql.Translate(CommandText, _conn.Session); }
            catch (Exception e) { throw new OleDbException(e.Message, e); }
            for (int i = 0; i < stmts.Count - 1; i++) Exec(stmts[i]);
            return stmts.Count > 0 ? stmts[stmts.Count - 1] : null;
        }

        int Exec(string sql)
        {
            try { using (var c = Pg(sql)) return c.ExecuteNonQuery(); }
            catch (PostgresException e) { throw new OleDbException(e.MessageText + " [" + sql + "]", e); }
        }

        // Rows affected by the whole batch, as SQL Server counts them (-1 when no statement changed rows)
        public override int ExecuteNonQuery()
        {
            if (_conn == null || _conn.State != ConnectionState.Open) throw new InvalidOperationException("ExecuteNonQuery: Connection property has not been initialized or is not open.");
            List<string> stmts;
            try { stmts = TSql.Translate(CommandText, _conn.Session); }
            catch (Exception e) { throw new OleDbException(e.Message, e); }
            int total = -1;
            foreach (string sql in stmts) { int n = Exec(sql); if (n >= 0) total = Math.Max(total, 0) + n; }
            return total;
        }

        public override object ExecuteScalar()
        {
            string last = RunPrefix();
            if (last == null) return null;
            try { using (var c = Pg(last)) { object o = c.ExecuteScalar(); return o; } }
            catch (PostgresException e) { throw new OleDbException(e.MessageText + " [" + last + "]", e); }
        }

        public new OleDbDataReader ExecuteReader() { return (OleDbDataReader)ExecuteDbDataReader(CommandBehavior.Default); }
        public new OleDbDataReader ExecuteReader(CommandBehavior behavior) { return (OleDbDataReader)ExecuteDbDataReader(behavior); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            string last = RunPrefix() ?? "SELECT 1 WHERE false";
            try { var c = Pg(last); return new OleDbDataReader(c.ExecuteReader(behavior & ~CommandBehavior.CloseConnection), c, TSql.Names(CommandText), behavior.HasFlag(CommandBehavior.CloseConnection) ? _conn : null); }
            catch (PostgresException e) { throw new OleDbException(e.MessageText + " [" + last + "]", e); }
        }
    }

    // Reader over Npgsql's; column names come back spelt as the SQL text or the schema spells them
    // (PostgreSQL folds unquoted names to lower case).
    public class OleDbDataReader : DbDataReader
    {
        readonly NpgsqlDataReader _r; readonly NpgsqlCommand _c; readonly Func<string, string> _name; readonly OleDbConnection _close;
        internal OleDbDataReader(NpgsqlDataReader r, NpgsqlCommand c, Func<string, string> name, OleDbConnection close) { _r = r; _c = c; _name = name; _close = close; }
        public override object this[int ordinal] { get { return GetValue(ordinal); } }
        public override object this[string name] { get { return GetValue(GetOrdinal(name)); } }
        public override int Depth { get { return 0; } }
        public override int FieldCount { get { return _r.FieldCount; } }
        public override bool HasRows { get { return _r.HasRows; } }
        public override bool IsClosed { get { return _r.IsClosed; } }
        public override int RecordsAffected { get { return _r.RecordsAffected; } }
        /// <summary>
        /// These getters convert with Convert. A decimal column read by GetInt32 is therefore
        /// rounded and returned, where OleDbDataReader throws InvalidCastException when the
        /// column's type does not match.
        /// </summary>
        public override bool GetBoolean(int i) { return Convert.ToBoolean(GetValue(i)); }
        public override byte GetByte(int i) { return Convert.ToByte(GetValue(i)); }
        public override long GetBytes(int i, long o, byte[] b, int bo, int l) { return _r.GetBytes(i, o, b, bo, l); }
        public override char GetChar(int i) { return Convert.ToChar(GetValue(i)); }
        public override long GetChars(int i, long o, char[] b, int bo, int l) { return _r.GetChars(i, o, b, bo, l); }
        public override string GetDataTypeName(int i) { return _r.GetDataTypeName(i); }
        public override DateTime GetDateTime(int i) { return Convert.ToDateTime(GetValue(i)); }
        public override decimal GetDecimal(int i) { return Convert.ToDecimal(GetValue(i)); }
        public override double GetDouble(int i) { return Convert.ToDouble(GetValue(i)); }
        public override IEnumerator GetEnumerator() { return new DbEnumerator(this); }
        public override Type GetFieldType(int i) { return _r.GetFieldType(i); }
        public override float GetFloat(int i) { return Convert.ToSingle(GetValue(i)); }
        public override Guid GetGuid(int i) { return _r.GetGuid(i); }
        public override short GetInt16(int i) { return Convert.ToInt16(GetValue(i)); }
        public override int GetInt32(int i) { return Convert.ToInt32(GetValue(i)); }
        public override long GetInt64(int i) { return Convert.ToInt64(GetValue(i)); }
        public override string GetName(int i) { return _name(_r.GetName(i)); }
        public override int GetOrdinal(string name) { for (int i = 0; i < FieldCount; i++) if (string.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase)) return i; return _r.GetOrdinal(name); }
        /// <summary>
        /// Convert.ToString turns DBNull into an empty string, so a null column gives "" here,
        /// where OleDbDataReader.GetString throws on a null value.
        /// </summary>
        public override string GetString(int i) { return Convert.ToString(GetValue(i)); }
        public override object GetValue(int i) { return _r.GetValue(i); }
        public override int GetValues(object[] values) { int n = Math.Min(values.Length, FieldCount); for (int i = 0; i < n; i++) values[i] = GetValue(i); return n; }
        public override bool IsDBNull(int i) { return _r.IsDBNull(i); }
        /// <summary>
        /// Only the batch's last statement reaches this reader, because the statements before it
        /// run through ExecuteNonQuery. Result sets of earlier SELECTs in the batch are therefore
        /// never returned, unlike OleDbDataReader, which steps through each of them.
        /// </summary>
        public override bool NextResult() { return _r.NextResult(); }
        public override bool Read() { return _r.Read(); }
        public override DataTable GetSchemaTable()
        {
            var t = _r.GetSchemaTable();
            if (t != null) foreach (DataRow row in t.Rows) row["ColumnName"] = _name(Convert.ToString(row["ColumnName"]));
            return t;
        }
        public override void Close() { _r.Close(); _c.Dispose(); if (_close != null) _close.Close(); }
        protected override void Dispose(bool disposing) { if (disposing) Close(); base.Dispose(disposing); }
    }

    public class OleDbDataAdapter : DbDataAdapter
    {
        public OleDbDataAdapter() { }
        public OleDbDataAdapter(OleDbCommand selectCommand) { SelectCommand = selectCommand; }
        public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection) { SelectCommand = new OleDbCommand(selectCommandText, selectConnection); }
        public OleDbDataAdapter(string selectCommandText, string selectConnectionString) { SelectCommand = new OleDbCommand(selectCommandText, new OleDbConnection(selectConnectionString)); }
        public new OleDbCommand SelectCommand { get { return (OleDbCommand)base.SelectCommand; } set { base.SelectCommand = value; } }
        public new OleDbCommand InsertCommand { get { return (OleDbCommand)base.InsertCommand; } set { base.InsertCommand = value; } }
        public new OleDbCommand UpdateCommand { get { return (OleDbCommand)base.UpdateCommand; } set { base.UpdateCommand = value; } }
        public new OleDbCommand DeleteCommand { get { return (OleDbCommand)base.DeleteCommand; } set { base.DeleteCommand = value; } }
    }
}
