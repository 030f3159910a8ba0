// Stand-in for VistaDB.Provider (the embedded VistaDB engine, not to be had here).
// The .vdb5 file is an SQLite file; every connection is handed on to Mono.Data.Sqlite. Like
// VistaDB, a batch may separate its statements by line ends alone: the command adds the ';'
// SQLite needs before a line that starts a new statement.
using System.Data;
using System.Data.Common;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace VistaDB.Provider
{
    /// <summary>
    /// Provider factory for "System.Data.VistaDB5".
    /// </summary>
    public sealed class VistaDBProviderFactory : DbProviderFactory
    {
        public static readonly VistaDBProviderFactory Instance = new VistaDBProviderFactory();

        /// <summary>
        /// Only connections are made: the other factory methods keep DbProviderFactory's defaults,
        /// which return null, whereas VistaDB's own factory also creates commands, parameters and
        /// adapters.
        /// </summary>
        public override DbConnection CreateConnection()
        {
            return new VistaDBConnection();
        }
    }

    public sealed class VistaDBConnection : DbConnection
    {
        internal readonly SqliteConnection Sqlite = new SqliteConnection();

        public override string ConnectionString { get => Sqlite.ConnectionString; set => Sqlite.ConnectionString = value; }
        public override string Database => Sqlite.Database;
        public override string DataSource => Sqlite.DataSource;
        public override string ServerVersion => Sqlite.ServerVersion;
        public override ConnectionState State => Sqlite.State;
        public override void ChangeDatabase(string databaseName) => Sqlite.ChangeDatabase(databaseName);
        public override void Open() => Sqlite.Open();
        public override void Close() => Sqlite.Close();
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => Sqlite.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => new VistaDBCommand(this);

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Sqlite.Dispose();
            }
            base.Dispose(disposing);
        }
    }

    public sealed class VistaDBCommand : DbCommand
    {
        private static readonly Regex StatementStart = new Regex(@"^\s*(UPDATE|INSERT|DELETE|CREATE|DROP|ALTER)\b", RegexOptions.IgnoreCase);
        private readonly SqliteCommand _sqlite = new SqliteCommand();
        private VistaDBConnection _connection;

        internal VistaDBCommand(VistaDBConnection connection)
        {
            DbConnection = connection;
        }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get => _sqlite.CommandTimeout; set => _sqlite.CommandTimeout = value; }
        public override CommandType CommandType { get => _sqlite.CommandType; set => _sqlite.CommandType = value; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get => _sqlite.UpdatedRowSource; set => _sqlite.UpdatedRowSource = value; }
        protected override DbParameterCollection DbParameterCollection => _sqlite.Parameters;
        protected override DbTransaction DbTransaction { get => _sqlite.Transaction; set => _sqlite.Transaction = (SqliteTransaction)value; }

        protected override DbConnection DbConnection
        {
            get => _connection;
            set
            {
                _connection = (VistaDBConnection)value;
                _sqlite.Connection = _connection?.Sqlite;
            }
        }

        public override void Cancel() => _sqlite.Cancel();
        public override void Prepare() => _sqlite.Prepare();
        protected override DbParameter CreateDbParameter() => _sqlite.CreateParameter();

        public override int ExecuteNonQuery()
        {
            _sqlite.CommandText = ToSqlite(CommandText);
            return _sqlite.ExecuteNonQuery();
        }

        public override object ExecuteScalar()
        {
            _sqlite.CommandText = ToSqlite(CommandText);
            return _sqlite.ExecuteScalar();
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            _sqlite.CommandText = ToSqlite(CommandText);
            return _sqlite.ExecuteReader(behavior);
        }

        /// <summary>
        /// Ends the statement before each line, outside a string literal, that starts a new one.
        /// </summary>
        private static string ToSqlite(string sql)
        {
            var result = new StringBuilder();
            bool inString = false;
            foreach (var line in sql.Split('\n'))
            {
                if (!inString && result.Length > 0 && StatementStart.IsMatch(line))
                {
                    result.Append(';');
                }
                result.Append(line).Append('\n');
                // an odd number of quotes opens or closes a string literal
                inString ^= line.Split('\'').Length % 2 == 0;
            }
            return result.ToString();
        }
    }
}
