/*
 * Implements the database contract over System.Data.SQLite with one SQLiteConnection, which Open
 * creates and Close shuts while remembering the last open path. SqlSelect and SqlExecute log
 * exceptions, set DidLastQueryFail and return null or -1 instead of throwing, and they also return
 * null or -1 on empty input. IsArchive and Version read the dortatra table through SqlSelect, so
 * both need an open connection. SqlExecutes runs a batch inside one transaction and reports how
 * many statements it was handed.
 */
using DortaTra.DataStructures.DataSets;
using Logging;
using System;
using System.Data;
using System.Data.SQLite;

namespace DortaTra.Database
{
    public class DatabaseConnectionSQLite : DatabaseConnection
    {
        /// <summary>
        /// Null until Open is first called; IsClosed treats null as closed.
        /// </summary>
        private SQLiteConnection databaseConnection;
        private bool m_bDidLastQueryFail;
        /// <summary>
        /// Path of the file most recently closed; Close copies the open path here.
        /// </summary>
        private string m_sPathFileLast;
        /// <summary>
        /// Path of the currently open file, or empty when nothing is open.
        /// </summary>
        private string m_sPathFileOpen;
        /// <summary>
        /// Reported by DatabaseVersion before any Open; Open replaces it with "SQLite v" plus the
        /// engine's version text.
        /// </summary>
        private string databaseVersion = "SQLite";

        public DatabaseConnectionSQLite() : base()
        {
          

            // Convert has only a getter, so this converter stays fixed for the object's lifetime.
            Convert = new DortaTra.Database.Databases.SQLite.ConverterSqLite();
            m_sPathFileOpen = string.Empty;
            m_sPathFileLast = string.Empty;
            m_bDidLastQueryFail = false;
        }

        /// <summary>
        /// Runs VACUUM on the current connection, which rebuilds the file to reclaim free space. It
        /// returns false when there is no connection. A connection that exists but is closed
        /// reaches the command, throws, is logged, and also returns false.
        /// </summary>
        public override bool Compact(string dbPassword)
        {
            if (databaseConnection == null)
            {
                return false;
            }

            try
            {

                using (var cmd = databaseConnection.CreateCommand())
                {
                    cmd.CommandText = "vacuum;";
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                DiagnosticServices.Log("[Compact Database] [Failed]");
                return false;
            }
            return true;
        }

        public override bool Close()
        {
            if (IsClosed())
            {
                return false;
            }
            databaseConnection.Close();
            // The open path moves into LastPathFileName, so after a close PathFileName is empty
            // and LastPathFileName names the file just shut.
            m_sPathFileLast = m_sPathFileOpen;
            m_sPathFileOpen = string.Empty;
            return true;
        }

        public override DortaTra.Database.Databases.TypeConverter Convert { get; }

        public override bool DidLastQueryFail
        {
            get
            {
                return m_bDidLastQueryFail;
            }

            set
            {
                m_bDidLastQueryFail = value;
            }
        }

        public override bool HasColumn(string sTable, string sColumn)
        {
            bool hasColumn = false;

            if (sTable == null || sColumn == null)
            {
                return false;
            }

            if (sTable.Length <= 0 || sColumn.Length <= 0)
            {
                return false;
            }

            if (IsClosed())
            {
                return false;
            }

            try
            {
                SQLiteCommand command = new SQLiteCommand("PRAGMA table_info('" + sTable.Replace("'", "''") + "');", databaseConnection);
                SQLiteDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                    if (reader.GetString(1) == sColumn)
                    {
                        hasColumn = true;
                    }
                }
                reader.Close();
                reader.Dispose();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                // Only a failure touches the flag here; a successful call leaves it as it was.
                m_bDidLastQueryFail = true;
            }

            return hasColumn;
        }



        public override bool HasTable(string tableName)
        {
            bool exists = false;

            if (tableName == null || databaseConnection == null || !IsOpen())
            {
                return false;
            }

            try
            {
                // Counts sqlite_master rows of type 'table' that carry this name, with the name
                // bound as a parameter. A count of exactly one means the table exists.
                var command = new SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @name",
                    databaseConnection);
                command.Parameters.AddWithValue("@name", tableName);
                var dReader = command.ExecuteReader();
                // COUNT(*) returns a single row even when nothing matches, so the first row always
                // holds the count, for example 0 for a missing table.
                dReader.Read();
                if (dReader.GetInt32(0) == 1)
                {
                    exists = true;
                }
                dReader.Close();
                dReader.Dispose();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
            return exists;
        }

        public override bool IsArchive()
        {
            IDataReader reader = null;
            bool isArchive = false;

            try
            {
                // The row with the highest db_version decides. IsArchive is true only when that
                // row's db_type equals 2. No row, any other value, a closed connection (null
                // reader) or a thrown query all give false.
                reader = SqlSelect("SELECT db_type FROM dortatra WHERE db_version = (SELECT MAX(db_version) FROM dortatra)");
                if (reader != null)
                {
                    if (reader.Read())
                    {
                        if (2 == reader.GetInt32(0))
                        {
                            isArchive = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
            // Closed outside the try, so the reader is released whether or not reading threw.
            if (reader != null)
            {
                reader.Close();
                reader.Dispose();
            }
            return isArchive;
        }

        public override bool IsClosed()
        {
            // IsClosed and IsOpen are not exact opposites: a connection in a state such as
            // Connecting or Broken is neither closed nor open.
            return databaseConnection == null || databaseConnection.State == ConnectionState.Closed;
        }

        public override bool IsOpen()
        {
            return databaseConnection?.State == ConnectionState.Open;
        }

        public override string LastPathFileName
        {
            get
            {
                return m_sPathFileLast;
            }
        }

        public override bool Open(string sPathFile, string sPassword)
        {
            // The path and password are concatenated into the connection string, so a ';' in
            // either changes its meaning. The SQLite interop outside Windows has no encryption
            // codec (no sqlite3_key), so the password is given on Windows only.
            databaseConnection = new SQLiteConnection("Data Source=" + sPathFile + ";Version=3;" + (Environment.OSVersion.Platform == PlatformID.Win32NT ? "Password=" + sPassword + ";" : string.Empty));
            // Open has no catch, so any exception from opening the file reaches the caller.
            databaseConnection.Open();
            // The result of IsValid is ignored; a file without the dortatra table still opens
            // and returns true.
            IsValid();
            // Recorded only after the connection has opened, so an Open that throws leaves
            // PathFileName unchanged.
            m_sPathFileOpen = sPathFile;
            // Built from the engine's version text, which DatabaseVersion reports from then on.
            databaseVersion = "SQLite v" + databaseConnection.ServerVersion;
            return databaseConnection.State == ConnectionState.Open;
        }

        public override string PathFileName
        {
            get
            {
                return m_sPathFileOpen;
            }
        }

        /// <summary>
        /// Highest db_version in dortatra; falls back to 100 when there is no row or the query
        /// fails. A NULL MAX, as on an empty table, makes GetInt16 throw and is logged before the
        /// fallback is used.
        /// </summary>
        public override short Version
        {
            get
            {
                IDataReader reader = null;
                short dbVersion = 0;
                dbVersion = 100;

                try
                {
                    reader = SqlSelect("SELECT MAX(db_version) FROM dortatra");
                    // SqlSelect returns null on a closed connection, and that also leaves the
                    // fallback value in place.
                    if (reader != null && reader.Read())
                    {
                        dbVersion = reader.GetInt16(0);
                    }
                }
                catch (Exception ex)
                {
                    DiagnosticServices.Log(ex);
                }

                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }

                return dbVersion;
            }
        }

        public override string DatabaseVersion
        {
            get
            {
                return databaseVersion;
            }
        }

        public override bool Has2GBLimit
        {
            get
            {
                // SQLite files are not held to the 2 GB cap that the base class assumes.
                return false;
            }
        }


        public override int SqlExecutes(string[] sSqlStatements)
        {
            try
            {
                // A null or empty batch returns -1 without touching the connection.
                if (sSqlStatements == null)
                {
                    return -1;
                }
                if (sSqlStatements.Length == 0)
                {
                    return -1;
                }

                // All statements share one transaction and commit together. One command object is
                // reused by swapping its text for each statement.
                using (SQLiteTransaction transaction = databaseConnection.BeginTransaction())
                {
                    SQLiteCommand command = new SQLiteCommand(string.Empty, databaseConnection, transaction);
                    foreach (string sSqlStatement in sSqlStatements)
                    {
                        // An exception from a single statement is caught inside the loop, so the
                        // remaining statements still run and the transaction still commits without
                        // that statement's effect.
                        try
                        {
                            command.CommandText = sSqlStatement;
                            command.ExecuteNonQuery();
                        }
                        catch (Exception ex)
                        {
                            string msg = ex.Message;
                        }
                    }
                    transaction.Commit();
                }
                // Returns the number of statements given, not the rows affected; for example, a
                // 100-statement batch returns 100. Callers that clear their buffer on a positive
                // result therefore treat the whole batch as written.
                return sSqlStatements.Length;

            }
            catch (SQLiteException ex)
            {
                DiagnosticServices.Log(ex);
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            // Reached only when beginning or committing the transaction throws, for example when
            // the connection is null or not open.
            return 0;
        }

        public override int SqlExecute(string sSqlStatement)
        {
            // -1 marks invalid input or a command that threw; otherwise the result is the
            // changed-row count from ExecuteNonQuery.
            int rowsAffected = -1;
            if (sSqlStatement == null)
            {
                return -1;
            }

            if (sSqlStatement.Length <= 0)
            {
                return -1;
            }

            try
            {
                using (SQLiteCommand command = new SQLiteCommand(sSqlStatement, databaseConnection))
                {
                    rowsAffected = command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                // Only failures set the flag here; a successful statement does not reset it.
                m_bDidLastQueryFail = true;
            }
            return rowsAffected;
        }

        public override IDataReader SqlSelect(string sSqlStatement)
        {
            // Passes an empty value list, so the SQL runs exactly as written.
            return SqlSelect(sSqlStatement, new object[0]);
        }

        /// <summary>
        /// SqlSelect with each '?' in the SQL bound, in order, to the next value. Dates are bound
        /// as the text DateTimeToSql writes, so they compare with the stored values.
        /// </summary>
        public IDataReader SqlSelect(string sSqlStatement, params object[] values)
        {
            IDataReader reader = null;

            if (sSqlStatement == null)
            {
                return null;
            }

            if (sSqlStatement.Length <= 0)
            {
                return null;
            }

            if (IsClosed())
            {
                return null;
            }

            try
            {
                // The reader is handed back to the caller, who must close and dispose it, as
                // IsArchive and Version do.
                using (SQLiteCommand command = new SQLiteCommand(sSqlStatement, databaseConnection))
                {
                    if (command != null)
                    {
                        foreach (object value in values)
                        {
                            // Values are added without names, so they bind by position. Trim
                            // strips the single quotes from the literal that DateTimeToSql builds,
                            // because a bound value must carry only the bare text.
                            command.Parameters.AddWithValue(null, value is DateTime dt ? Convert.DateTimeToSql(dt).Trim('\'') : value);
                        }
                        reader = command.ExecuteReader();
                        // Reset on success, so the flag reflects the most recent SqlSelect, or the
                        // most recent failing call of any query method.
                        m_bDidLastQueryFail = false;
                    }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                m_bDidLastQueryFail = true;
            }
            return reader;
        }

        /// <summary>
        /// IsArchive reads the dortatra table and Compact runs VACUUM, so both capabilities are
        /// switched on.
        /// </summary>
        public override bool SupportsArchive => true;
        public override bool SupportsCompact => true;
    }
}
