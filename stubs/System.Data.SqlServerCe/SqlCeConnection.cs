// Stands in for SqlCeConnection and SqlCeTransaction of SQL Server Compact 4.0
// (System.Data.SqlServerCe), which does not run here: the connection opens the same file as an SQLite
// database (write-ahead log, so readers and a writer can work at once).
using System;
using System.Data.Common;
using System.Data.SQLite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : DbConnection
    {
        private string connectionString = string.Empty;
        private SQLiteConnection inner = new SQLiteConnection();

        public SqlCeConnection()
        {
        }

        public SqlCeConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        internal SQLiteConnection Inner
        {
            get { return inner; }
        }

        /// <summary>
        /// The SQL Server Compact connection string; only its Data Source is used.
        /// </summary>
        public override string ConnectionString
        {
            get { return connectionString; }
            set
            {
                connectionString = value ?? string.Empty;
                inner.ConnectionString = ToSQLiteConnectionString(connectionString);
            }
        }

        public override string Database
        {
            get { return inner.Database; }
        }

        public override string DataSource
        {
            get { return GetDataSource(connectionString); }
        }

        /// <summary>
        /// Gives the version of the SQLite library, not of the SQL Server Compact engine.
        /// </summary>
        public override string ServerVersion
        {
            get { return inner.ServerVersion; }
        }

        public override ConnectionState State
        {
            get { return inner.State; }
        }

        public override void ChangeDatabase(string databaseName)
        {
            inner.ChangeDatabase(databaseName);
        }

        public override void Close()
        {
            inner.Close();
        }

        public override void Open()
        {
            inner.Open();
        }

        public override DataTable GetSchema()
        {
            return inner.GetSchema();
        }

        public override DataTable GetSchema(string collectionName)
        {
            return inner.GetSchema(collectionName);
        }

        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            return inner.GetSchema(collectionName, restrictionValues);
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            // SQLite knows two levels: Serializable takes the write lock at once, any other level
            // defers it to the first write.
            return new SqlCeTransaction(this, inner.BeginTransaction(isolationLevel == IsolationLevel.Serializable ? IsolationLevel.Serializable : IsolationLevel.ReadCommitted));
        }

        protected override DbCommand CreateDbCommand()
        {
            return new SqlCeCommand { Connection = this };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                inner.Dispose();
            }
            base.Dispose(disposing);
        }

        internal static string GetDataSource(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString ?? string.Empty };
            object value;
            return builder.TryGetValue("Data Source", out value) ? Convert.ToString(value) : null;
        }

        /// <summary>
        /// Besides the file, the SQLite string always stores GUIDs as binary and gives commands a
        /// default timeout of 30 seconds, whatever else the Compact string held.
        /// </summary>
        internal static string ToSQLiteConnectionString(string connectionString)
        {
            var builder = new SQLiteConnectionStringBuilder
            {
                DataSource = GetDataSource(connectionString),
                Version = 3,
                JournalMode = SQLiteJournalModeEnum.Wal,
                DefaultTimeout = 30,
                BinaryGUID = true,
            };
            return builder.ConnectionString;
        }
    }

    public sealed class SqlCeTransaction : DbTransaction
    {
        private readonly SqlCeConnection connection;

        internal SqlCeTransaction(SqlCeConnection connection, SQLiteTransaction inner)
        {
            this.connection = connection;
            Inner = inner;
        }

        internal SQLiteTransaction Inner { get; }

        public override IsolationLevel IsolationLevel
        {
            get { return Inner.IsolationLevel; }
        }

        protected override DbConnection DbConnection
        {
            get { return connection; }
        }

        public override void Commit()
        {
            Inner.Commit();
        }

        public override void Rollback()
        {
            Inner.Rollback();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Inner.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
