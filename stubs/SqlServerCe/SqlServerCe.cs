// Stand-in for Microsoft SQL Server Compact (System.Data.SqlServerCe). The real provider is a
// Windows-only native engine that can't be had on this machine, so these types keep its names and
// keep the .sdf file at the given path as a SQLite database, worked through System.Data.SQLite.
// Only what the program's ADO.NET calls need is here.

using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : DbConnection
    {
        readonly SQLiteConnection inner = new SQLiteConnection();
        string connectionString = string.Empty;
        string dataSource = string.Empty;

        public SqlCeConnection() => inner.StateChange += (sender, e) => OnStateChange(e);

        public SqlCeConnection(string connectionString) : this() => ConnectionString = connectionString;

        internal SQLiteConnection Inner => inner;

        // A string the builder rejects throws here and leaves the connection as it was.
        public override string ConnectionString
        {
            get => connectionString;
            set
            {
                var builder = new SqlCeConnectionStringBuilder(value ?? string.Empty);
                // SQL Server Compact never creates a file on Open, so SQLite must not either.
                inner.ConnectionString = new SQLiteConnectionStringBuilder { DataSource = builder.DataSource, FailIfMissing = true }.ConnectionString;
                connectionString = value ?? string.Empty;
                dataSource = builder.DataSource;
            }
        }

        public override string DataSource => dataSource;
        public override string Database => dataSource;
        /// <summary>
        /// Gives the SQLite engine's version string, not the SQL Server Compact version the real
        /// provider reports.
        /// </summary>
        public override string ServerVersion => inner.ServerVersion;
        public override ConnectionState State => inner.State;

        public override void Open() => inner.Open();
        public override void Close() => inner.Close();

        // SQL Server Compact has one database per file, so changing database means another file.
        public override void ChangeDatabase(string databaseName)
        {
            var builder = new SqlCeConnectionStringBuilder(connectionString) { DataSource = databaseName };
            var wasOpen = State == ConnectionState.Open;
            Close();
            ConnectionString = builder.ConnectionString;
            if (wasOpen) Open();
        }

        /// <summary>
        /// Returns a SQLiteTransaction where the real provider gives a SqlCeTransaction, so a
        /// caller casting the result to SqlCeTransaction cannot work against this stub.
        /// </summary>
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => new SqlCeCommand { Connection = this };

        protected override void Dispose(bool disposing)
        {
            if (disposing) inner.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class SqlCeCommand : DbCommand
    {
        readonly SQLiteCommand inner = new SQLiteCommand();
        readonly SqlCeParameterCollection parameters = new SqlCeParameterCollection();
        SqlCeConnection connection;

        public SqlCeCommand() { }

        public SqlCeCommand(string commandText) => CommandText = commandText;

        public SqlCeCommand(string commandText, SqlCeConnection connection) : this(commandText) => Connection = connection;

        public override string CommandText { get => inner.CommandText; set => inner.CommandText = value; }
        public override int CommandTimeout { get => inner.CommandTimeout; set => inner.CommandTimeout = value; }
        public override CommandType CommandType { get => inner.CommandType; set => inner.CommandType = value; }
        public override bool DesignTimeVisible { get => inner.DesignTimeVisible; set => inner.DesignTimeVisible = value; }
        public override UpdateRowSource UpdatedRowSource { get => inner.UpdatedRowSource; set => inner.UpdatedRowSource = value; }

        public new SqlCeConnection Connection
        {
            get => connection;
            set
            {
                inner.Connection = value?.Inner;
                connection = value;
            }
        }

        public new SqlCeParameterCollection Parameters => parameters;

        protected override DbConnection DbConnection { get => Connection; set => Connection = (SqlCeConnection)value; }
        protected override DbParameterCollection DbParameterCollection => parameters;
        protected override DbTransaction DbTransaction { get => inner.Transaction; set => inner.Transaction = (SQLiteTransaction)value; }

        public override void Cancel() => inner.Cancel();
        public override void Prepare() => Bound().Prepare();
        public override int ExecuteNonQuery() => Bound().ExecuteNonQuery();
        public override object ExecuteScalar() => Bound().ExecuteScalar();
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => Bound().ExecuteReader(behavior);
        protected override DbParameter CreateDbParameter() => new SqlCeParameter();

        // The parameters are handed to SQLite just before each run, so changes made between runs
        // (as DbDataAdapter.Update does per row) are always seen.
        SQLiteCommand Bound()
        {
            inner.Parameters.Clear();
            foreach (SqlCeParameter parameter in parameters) inner.Parameters.Add(parameter.Inner);
            return inner;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) inner.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class SqlCeDataAdapter : DbDataAdapter
    {
        public SqlCeDataAdapter() { }

        public SqlCeDataAdapter(SqlCeCommand selectCommand) => SelectCommand = selectCommand;

        public SqlCeDataAdapter(string selectCommandText, SqlCeConnection selectConnection)
            : this(new SqlCeCommand(selectCommandText, selectConnection)) { }

        // Fill, FillSchema and Update are DbDataAdapter's own, run through these commands' readers.
        public new SqlCeCommand SelectCommand { get => (SqlCeCommand)base.SelectCommand; set => base.SelectCommand = value; }
        public new SqlCeCommand InsertCommand { get => (SqlCeCommand)base.InsertCommand; set => base.InsertCommand = value; }
        public new SqlCeCommand UpdateCommand { get => (SqlCeCommand)base.UpdateCommand; set => base.UpdateCommand = value; }
        public new SqlCeCommand DeleteCommand { get => (SqlCeCommand)base.DeleteCommand; set => base.DeleteCommand = value; }
    }

    public sealed class SqlCeParameter : DbParameter
    {
        public SqlCeParameter() { }

        public SqlCeParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
        }

        internal SQLiteParameter Inner { get; } = new SQLiteParameter();

        public override DbType DbType { get => Inner.DbType; set => Inner.DbType = value; }
        public override ParameterDirection Direction { get => Inner.Direction; set => Inner.Direction = value; }
        public override bool IsNullable { get => Inner.IsNullable; set => Inner.IsNullable = value; }
        public override string ParameterName { get => Inner.ParameterName; set => Inner.ParameterName = value; }
        public override int Size { get => Inner.Size; set => Inner.Size = value; }
        public override string SourceColumn { get => Inner.SourceColumn; set => Inner.SourceColumn = value; }
        public override bool SourceColumnNullMapping { get => Inner.SourceColumnNullMapping; set => Inner.SourceColumnNullMapping = value; }
        public override DataRowVersion SourceVersion { get => Inner.SourceVersion; set => Inner.SourceVersion = value; }
        public override object Value { get => Inner.Value; set => Inner.Value = value; }

        public override void ResetDbType() => Inner.ResetDbType();
    }

    public sealed class SqlCeParameterCollection : DbParameterCollection
    {
        readonly List<SqlCeParameter> items = new List<SqlCeParameter>();

        internal SqlCeParameterCollection() { }

        public override int Count => items.Count;
        public override object SyncRoot => ((ICollection)items).SyncRoot;

        public override int Add(object value)
        {
            items.Add(Cast(value));
            return items.Count - 1;
        }

        public override void AddRange(Array values)
        {
            foreach (var value in values) Add(value);
        }

        public override void Clear() => items.Clear();
        public override bool Contains(object value) => items.Contains(value as SqlCeParameter);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);
        public override IEnumerator GetEnumerator() => items.GetEnumerator();
        public override int IndexOf(object value) => items.IndexOf(value as SqlCeParameter);
        public override int IndexOf(string parameterName) => items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));
        public override void Insert(int index, object value) => items.Insert(index, Cast(value));
        public override void Remove(object value) => items.Remove(Cast(value));
        public override void RemoveAt(int index) => items.RemoveAt(index);
        public override void RemoveAt(string parameterName) => items.RemoveAt(Find(parameterName));

        protected override DbParameter GetParameter(int index) => items[index];
        protected override DbParameter GetParameter(string parameterName) => items[Find(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => items[index] = Cast(value);
        protected override void SetParameter(string parameterName, DbParameter value) => items[Find(parameterName)] = Cast(value);

        int Find(string parameterName)
        {
            var index = IndexOf(parameterName);
            if (index < 0) throw new IndexOutOfRangeException($"No parameter named '{parameterName}' in this collection.");
            return index;
        }

        static SqlCeParameter Cast(object value) =>
            value as SqlCeParameter ?? throw new InvalidCastException("The collection takes only non-null SqlCeParameter objects.");
    }

    public sealed class SqlCeConnectionStringBuilder : DbConnectionStringBuilder
    {
        // The keywords SQL Server Compact accepts (each may also carry the "ssce:" prefix); any
        // other keyword is rejected, as the real builder does. Only Data Source is acted on here.
        static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "Data Source", "Password", "Pwd", "Database Password", "Encrypt", "Encrypt Database",
            "Encryption Mode", "Case Sensitive", "CaseSensitive", "Mode", "File Mode",
            "Max Buffer Size", "Max Database Size", "Default Lock Timeout", "Default Lock Escalation",
            "Flush Interval", "Autoshrink Threshold", "Temp File Directory", "Temp Path",
            "Temp File Max Size", "Persist Security Info", "Locale Identifier", "LCID", "Enlist",
        };

        public SqlCeConnectionStringBuilder() { }

        public SqlCeConnectionStringBuilder(string connectionString) => ConnectionString = connectionString;

        public string DataSource
        {
            get => TryGetValue("Data Source", out var value) ? Convert.ToString(value) : string.Empty;
            set => this["Data Source"] = value;
        }

        public override object this[string keyword]
        {
            get => base[keyword];
            set
            {
                var name = keyword?.Trim() ?? string.Empty;
                if (name.StartsWith("ssce:", StringComparison.OrdinalIgnoreCase)) name = name.Substring(5).Trim();
                if (!Keywords.Contains(name)) throw new ArgumentException($"Keyword not supported: '{keyword}'.");
                base[keyword] = value;
            }
        }
    }

    public sealed class SqlCeEngine : IDisposable
    {
        readonly string connectionString;

        public SqlCeEngine(string connectionString) => this.connectionString = connectionString;

        // Like SQL Server Compact, fails when the file already exists. SQLite takes an empty file
        // as an empty database.
        public void CreateDatabase()
        {
            // Only Data Source is used. A password, encryption setting or locale in the connection
            // string is ignored here, whereas the real engine applies them to the new database.
            using (new FileStream(FilePath(), FileMode.CreateNew, FileAccess.Write)) { }
        }

        // Opening fails when the file is missing (see SqlCeConnection.ConnectionString).
        public void Shrink()
        {
            using (var connection = new SqlCeConnection(connectionString))
            using (var command = new SqlCeCommand("VACUUM", connection))
            {
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        // Nothing stays open between calls, so there is nothing to release.
        public void Dispose() { }

        string FilePath()
        {
            var path = new SqlCeConnectionStringBuilder(connectionString).DataSource;
            if (string.IsNullOrEmpty(path)) throw new ArgumentException("The connection string names no Data Source.");
            return path;
        }
    }
}
