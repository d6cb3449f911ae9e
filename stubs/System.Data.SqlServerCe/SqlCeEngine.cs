// Stands in for SqlCeEngine, RepairOption and SqlCeException of SQL Server Compact 4.0
// (System.Data.SqlServerCe), which does not run here: the database file is an SQLite database, made,
// checked and compacted through SQLite.
using System;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;

namespace System.Data.SqlServerCe
{
    public enum RepairOption
    {
        RecoverAllPossibleRows,
        RecoverCorruptedRows,
    }

    [Serializable]
    public class SqlCeException : DbException
    {
        public SqlCeException(string message) : base(message) { }
        public SqlCeException(string message, Exception innerException) : base(message, innerException) { }
    }

    public class SqlCeEngine : IDisposable
    {
        private readonly string connectionString;

        public SqlCeEngine(string connectionString)
        {
            this.connectionString = connectionString;
        }

        /// <summary>
        /// Makes a new, empty database file; it must not exist yet.
        /// </summary>
        public void CreateDatabase()
        {
            string path = SqlCeConnection.GetDataSource(connectionString);
            if (File.Exists(path))
            {
                throw new SqlCeException(string.Format("The database file already exists: {0}", path));
            }

            Run(connection => { });
        }

        /// <summary>
        /// True when SQLite's integrity check finds the file sound.
        /// </summary>
        public bool Verify()
        {
            bool sound = false;
            Run(connection =>
            {
                using (var command = new SQLiteCommand("PRAGMA integrity_check;", connection))
                {
                    sound = string.Equals(Convert.ToString(command.ExecuteScalar()), "ok", StringComparison.OrdinalIgnoreCase);
                }
            });
            return sound;
        }

        /// <summary>
        /// SQLite has no row recovery: the file is rebuilt with its indexes, which fails on a file
        /// that cannot be read.
        /// </summary>
        public void Repair(string destinationConnectionString, RepairOption option)
        {
            Execute("REINDEX;");
            Execute("VACUUM;");
        }

        public void Compact(string destinationConnectionString)
        {
            Execute("VACUUM;");
        }

        public void Dispose()
        {
        }

        private void Execute(string sql)
        {
            Run(connection =>
            {
                using (var command = new SQLiteCommand(sql, connection))
                {
                    command.ExecuteNonQuery();
                }
            });
        }

        private void Run(Action<SQLiteConnection> action)
        {
            try
            {
                using (var connection = new SQLiteConnection(SqlCeConnection.ToSQLiteConnectionString(connectionString)))
                {
                    connection.Open();
                    action(connection);
                }
            }
            catch (SQLiteException ex)
            {
                throw new SqlCeException(ex.Message, ex);
            }
        }
    }
}
