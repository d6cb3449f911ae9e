/*
 * Wraps a Microsoft Access database file opened through the Jet OLE DB provider and builds the
 * DatabaseConnection operations on a pool of OleDbConnection objects. Open builds the connection
 * string and seeds the pool with one connection. Open or closed is judged only by the pool's
 * count, so Close empties the pool. Each query borrows a connection and hands it back afterwards.
 * SqlSelect is the exception: its connection stays tied to the returned reader until the caller
 * closes that reader. Compact closes the file, rebuilds it into a temporary copy with the JRO
 * engine, swaps the copy in and reopens it.
 */
using System;
using System.Data;
using System.Data.OleDb;

using DortaTra.Database.Databases;
using DortaTra.Database.Databases.Access;

namespace DortaTra.Database.Database
{
    public class DatabaseConnectionAccess : DatabaseConnection
    {
        /// <summary>
        /// Set after each query or schema attempt: true when an exception was caught (or, for
        /// HasColumn and HasTable, no schema table came back), false on success. Early returns
        /// leave it unchanged, and so does a failed connection fetch.
        /// </summary>
        private bool m_bDidLastQueryFail;

        private readonly DatabaseConnectionPool<OleDbConnection> m_dbConnectionPool;

        /// <summary>
        /// Path of the database most recently closed. Close copies the open path here, and
        /// Compact's compaction, file swap and reopen all work from this value.
        /// </summary>
        private string m_sPathFileLast;
        /// <summary>
        /// Path of the open database. It is set only after Open succeeds and is reset to empty by
        /// Close.
        /// </summary>
        private string m_sPathFileOpen;


        public DatabaseConnectionAccess()
        {
            Convert = new ConverterAccess();

            // Create a database connection pool.
            m_dbConnectionPool = new DatabaseConnectionPool<OleDbConnection>();

            m_sPathFileOpen = string.Empty;
            m_sPathFileLast = string.Empty;

            m_bDidLastQueryFail = false;

            DatabaseVersion = "Access";
        }

        /// <summary>
        /// Borrows a pooled connection for one schema call and returns it in the finally block,
        /// whether the call returns or throws. There is no catch, so exceptions reach the caller.
        /// </summary>
        public DataTable GetSchema(string statement, string[] restrictions)
        {
            OleDbConnection oOleDbConnection;

            oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

            try
            {
                return oOleDbConnection.GetSchema(statement, restrictions);
            }
            finally
            {
                if (oOleDbConnection != null) m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }
        }

        /// <summary>
        /// Same borrow-and-return pattern as GetSchema, for the OLE DB schema rowset chosen by the
        /// guid and restriction values.
        /// </summary>
        public DataTable GetOleDbSchemaTable(Guid guid, object[] objects)
        {
            OleDbConnection oleDbConnection = m_dbConnectionPool.FetchAvailableConnection();
            try
            {
                return oleDbConnection.GetOleDbSchemaTable(guid, objects);
            }
            finally
            {
                if (oleDbConnection != null) m_dbConnectionPool.ReturnConnection(oleDbConnection);
            }
        }

        /// <summary>
        /// Returns true unless the database was open beforehand and cannot be reopened, in which
        /// case the process exits. A failed compaction is only logged, so the return value does not
        /// say whether compaction happened.
        /// </summary>
        public override bool Compact(string dbPassword)
        {
            JRO.JetEngine oJetEngineClass = new JRO.JetEngineClass();
            string sPathFile = string.Empty;

            bool bIsOpen = IsOpen();

            // Taken from the open path before Close clears it. For example, an open x.mdb is
            // compacted into x.mdb.compact, which then replaces x.mdb.
            sPathFile = m_sPathFileOpen + ".compact";

            // Delete the temporary compacted file in case it already exists.
            try
            {
                if (System.IO.File.Exists(sPathFile))
                    System.IO.File.Delete(sPathFile);
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
            }

            // Close the database in case its currently open.
            try
            {
                // Close releases the pooled connections and moves the open path into
                // m_sPathFileLast, which the compaction, delete and rename below all use.
                Close();

                Logging.DiagnosticServices.Log("[Compact Database] [Started] \"" + m_sPathFileLast + "\"");

                // Compact the temporary compacted database.
                oJetEngineClass.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
                    + m_sPathFileLast + ";Jet OLEDB:Database Password=" + dbPassword,
                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
                    + sPathFile + ";Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password="
                    + dbPassword);

                // Delete the temporary uncompacted file now that we don't need it anymore.
                System.IO.File.Delete(m_sPathFileLast);

                // Rename the temporary compacted file now that we no longer need the original file.
                System.IO.File.Move(sPathFile, m_sPathFileLast);

                Logging.DiagnosticServices.Log("[Compact Database] [Completed]");
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                Logging.DiagnosticServices.Log("[Compact Database] [Failed]");
            }

            // Re-open the database in case it was opened before compaction.
            // If we try and open it but we cannot then exit the application so that the user can 
            // close it down, seek help, and not get in any more trouble.
            if ((bIsOpen) && (!IsOpen()) && !Open(m_sPathFileLast, dbPassword))
            {
                Environment.Exit(1);
                return false;
            }

            return true;
        }

        public override TypeConverter Convert { get; }

        public override bool DidLastQueryFail
        {
            get { return m_bDidLastQueryFail; }
            set { m_bDidLastQueryFail = value; }
        }

        public override string LastPathFileName
        {
            get
            {
                return m_sPathFileLast;
            }
        }

        public override string PathFileName
        {
            get
            {
                return m_sPathFileOpen;
            }
        }

        /// <summary>
        /// Starts from 100 and replaces it with the highest db_version in the dortatra table. On a
        /// closed database SqlSelect returns null, and any exception from the query or the read is
        /// logged; both keep the default.
        /// </summary>
        public override short Version
        {
            get
            {
                IDataReader drReader = null;
                short siResult = 0;

                siResult = 100; // Version 1.00

                // Try to get the database version.
                try
                {
                    drReader = SqlSelect("SELECT MAX(db_version) FROM dortatra");

                    if (drReader != null)
                    {
                        if (drReader.Read())
                            siResult = drReader.GetInt16(0);
                    }
                }
                catch (Exception objEx)
                {
                    Logging.DiagnosticServices.Log(objEx);
                }

                // Closing the reader is what lets the pool reuse the connection that SqlSelect
                // attached to it.
                if (drReader != null)
                {
                    drReader.Close();
                    drReader.Dispose();
                }

                return siResult;
            }
        }

        public override string DatabaseVersion { get; }
        public override bool SupportsArchive
        {
            get
            { return true; }
        }

        public override bool SupportsCompact
        {
            get
            { return true; }
        }



        /// <summary>
        /// Returns false when nothing is open. Emptying the pool is what makes IsOpen report false.
        /// </summary>
        public override bool Close()
        {
            if (IsClosed())
                return false;

            // Clear and close all the connections in the database connection pool.
            m_dbConnectionPool.Clear();

            // Save the open path file name to the last path file name for open handling of the
            // various database types.
            m_sPathFileLast = m_sPathFileOpen;

            // Clear the open path file name for open handling of the various database types.
            m_sPathFileOpen = string.Empty;

            return true;
        }

        /// <summary>
        /// Returns false for null or empty names, a closed database, a missing column or any
        /// failure. Only DidLastQueryFail tells a missing column apart from an error. The columns
        /// rowset is restricted to the table, and each row's fourth field holds a column name.
        /// </summary>
        public override bool HasColumn(string sTable, string sColumn)
        {
            OleDbConnection oOleDbConnection = null;
            DataTable dtSchema = null;
            int iSchemaIndex = 0;
            bool bHasColumn = false;

            if ((sTable == null) || (sColumn == null))
                return false;

            if ((sTable.Length <= 0) || (sColumn.Length <= 0))
                return false;

            if (IsClosed())
                return false;

            // Try to determine if the database has the column.
            try
            {
                oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

                if (oOleDbConnection != null)
                {
                    dtSchema = oOleDbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns,
                        new object[] { null, null, sTable, null });

                    if (dtSchema != null)
                    {
                        // Search backwards due to insertion of new columns to
                        // see if the column is in the database.
                        // Column name is 4th item in a row on a column schema 
                        // table index.
                        for (iSchemaIndex = dtSchema.Rows.Count - 1;
                            iSchemaIndex >= 0; iSchemaIndex--)
                        {
                            // string.Equals is an ordinal, case-sensitive match: a column stored
                            // as Name is not found when asked for name.
                            if (dtSchema.Rows[iSchemaIndex].ItemArray[3].ToString().Equals(sColumn))
                            {
                                bHasColumn = true;
                                break;
                            }
                        }
                    }

                    m_bDidLastQueryFail = (dtSchema == null);
                }
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                m_bDidLastQueryFail = true;
            }
            finally
            {
                if (dtSchema != null) dtSchema.Dispose();
                if (oOleDbConnection != null) m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }

            return bHasColumn;
        }

        /// <summary>
        /// Same contract as HasColumn: false for bad input, a closed database, a missing table or
        /// an error, with DidLastQueryFail telling the last two apart.
        /// </summary>
        public override bool HasTable(string sTable)
        {
            OleDbConnection oOleDbConnection = null;
            DataTable dtSchema = null;
            bool bHasTable = false;

            if (sTable == null)
                return false;

            if (sTable.Length <= 0)
                return false;

            if (IsClosed())
                return false;

            // Try to determine if the database has the table.
            try
            {
                oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

                if (oOleDbConnection != null)
                {
                    // The fourth restriction keeps only rows whose table type is TABLE, so views
                    // and system tables are not counted. Any returned row means the table exists.
                    dtSchema = oOleDbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                        new object[] { null, null, sTable, "TABLE" });

                    if ((dtSchema != null) && (dtSchema.Rows.Count > 0))
                        bHasTable = true;

                    m_bDidLastQueryFail = (dtSchema == null);
                }
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                m_bDidLastQueryFail = true;
            }
            finally
            {
                if (dtSchema != null) dtSchema.Dispose();
                if (oOleDbConnection != null) m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }

            return bHasTable;
        }

        /// <summary>
        /// Reads db_type from the first row carrying the highest db_version. No row, a closed
        /// database or an exception all give false.
        /// </summary>
        public override bool IsArchive()
        {
            IDataReader drQueryResults = null;
            bool bIsDataStock = false;

            // Try to get the database type.
            try
            {
                drQueryResults = SqlSelect("SELECT db_type FROM dortatra WHERE db_version = " +
                                           "(SELECT MAX(db_version) FROM dortatra)");

                // Database type 2 is an archive.
                if ((drQueryResults != null) && drQueryResults.Read() &&
                    2 == drQueryResults.GetByte(0))
                    bIsDataStock = true;
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
            }

            if (drQueryResults != null)
            {
                drQueryResults.Close();
                drQueryResults.Dispose();
            }
            return bIsDataStock;
        }

        /// <summary>
        /// Counts every pooled connection, busy or free; the state of each individual connection is
        /// not checked.
        /// </summary>
        public override bool IsClosed()
        {
            if (m_dbConnectionPool.Count > 0)
                return false;
            return true;
        }

        public override bool IsOpen()
        {
            if (m_dbConnectionPool.Count > 0)
                return true;
            return false;
        }

        /// <summary>
        /// Fails on a null or empty path or when already open. A password clause is added only for
        /// a non-empty password. Connection errors are logged rather than thrown, and success is
        /// judged by whether the pool then holds a free connection.
        /// </summary>
        public override bool Open(string sPathFile, string sPassword)
        {
            string sConnectionString = string.Empty;

            if (sPathFile == null)
                return false;

            if (sPathFile.Length <= 0)
                return false;

            if (IsOpen())
                return false;

            // Create the open connection string.
            sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + sPathFile;

            if ((sPassword != null) && (sPassword.Length > 0))
                sConnectionString += ";Jet OLEDB:Database Password=" + sPassword;

            // Create the connections for the database connection pool.
            try
            {
                // The pool keeps this string for every connection it creates later, including
                // extra ones FetchAvailableConnection adds while others are busy.
                m_dbConnectionPool.ConnectionString = sConnectionString;
                m_dbConnectionPool.CreateConnection();
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
            }

            // If CreateConnection threw, the pool is still empty, so Open returns false and
            // m_sPathFileOpen is left unchanged.
            if (!m_dbConnectionPool.HasAvailableConnection())
                return false;

            // Save the open path file name for open handling of the various database types.
            m_sPathFileOpen = sPathFile;

            return true;
        }

        /// <summary>
        /// Returns ExecuteNonQuery's affected-row count, or -1 for null or empty SQL, a closed
        /// database, no connection or an exception.
        /// </summary>
        public override int SqlExecute(string sSqlStatement)
        {
            OleDbConnection oOleDbConnection = null;
            OleDbCommand dbCommand = null;
            int iNumRowsEffected = -1;

            if (sSqlStatement == null)
                return -1;

            if (sSqlStatement.Length <= 0)
                return -1;

            if (IsClosed())
                return -1;

            // Try to execute the command.
            try
            {
                oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

                if (oOleDbConnection != null)
                {
                    dbCommand = new OleDbCommand(sSqlStatement, oOleDbConnection);

                    if (dbCommand != null)
                    {
                        iNumRowsEffected = dbCommand.ExecuteNonQuery();

                        m_bDidLastQueryFail = false;
                    }
                }
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                m_bDidLastQueryFail = true;
            }
            finally
            {
                if (dbCommand != null) dbCommand.Dispose();
                if (oOleDbConnection != null) m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }

            return iNumRowsEffected;
        }


        /// <summary>
        /// Runs every statement on one connection inside one transaction, so either the whole batch
        /// commits or none of it does. On success it returns the statement count, not the affected
        /// rows. For example, three statements that commit give 3. If the second fails, the first
        /// is rolled back as well and -1 is returned.
        /// </summary>
        public override int SqlExecutes(string[] sSqlStatements)
        {
            OleDbConnection oOleDbConnection = null;
            OleDbTransaction dbTransaction = null;
            int iNumRowsEffected = -1;

            if (sSqlStatements == null)
                return -1;

            if (sSqlStatements.Length == 0)
                return -1;

            if (IsClosed())
                return -1;

            // Try to execute the command.
            try
            {
                oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

                if (oOleDbConnection != null)
                {
                    dbTransaction = oOleDbConnection.BeginTransaction();

                    OleDbCommand dbCommand = new OleDbCommand(string.Empty, oOleDbConnection, dbTransaction);

                    foreach (string sSqlStatement in sSqlStatements)
                    {
                        dbCommand.CommandText = sSqlStatement;
                        // Each statement is prepared and run in array order through the same
                        // command, which stays bound to the transaction.
                        dbCommand.Prepare();
                        dbCommand.ExecuteNonQuery();
                    }

                    dbTransaction.Commit();

                    iNumRowsEffected = sSqlStatements.Length;

                    m_bDidLastQueryFail = false;
                    if (dbCommand != null) dbCommand.Dispose();
                }
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                m_bDidLastQueryFail = true;
                // The rollback has its own try, so a failing rollback is logged while -1 is still
                // returned.
                try
                {
                    if (dbTransaction != null) dbTransaction.Rollback();
                }
                catch (Exception objRollbackEx)
                {
                    Logging.DiagnosticServices.Log(objRollbackEx);
                }
            }
            finally
            {
                if (oOleDbConnection != null) m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }

            return iNumRowsEffected;
        }

        /// <summary>
        /// Returns an open reader, or null for bad input, a closed database or a failure. The
        /// caller must close the reader: its connection stays out of the pool until then, and
        /// further queries in the meantime make the pool open extra connections.
        /// </summary>
        public override IDataReader SqlSelect(string sSqlStatement)
        {
            OleDbConnection oOleDbConnection = null;
            OleDbCommand dbCommand = null;
            OleDbDataReader dbReader = null;

            if (sSqlStatement == null)
                return null;

            if (sSqlStatement.Length <= 0)
                return null;

            if (IsClosed())
                return null;

            // Try to open the query.
            try
            {
                oOleDbConnection = m_dbConnectionPool.FetchAvailableConnection();

                if (oOleDbConnection != null)
                {
                    dbCommand = new OleDbCommand(sSqlStatement, oOleDbConnection);

                    if (dbCommand != null)
                    {
                        dbReader = dbCommand.ExecuteReader();

                        // The connection is not marked available here. The pool treats it as free
                        // once it finds this reader closed.
                        m_dbConnectionPool.ReturnConnectionAfterReaderCloses(oOleDbConnection, dbReader);

                        m_bDidLastQueryFail = false;
                    }
                }
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
                m_bDidLastQueryFail = true;
            }
            finally
            {
                if (dbCommand != null) dbCommand.Dispose();
                // With no reader to watch, nothing would ever free the connection, so every
                // failure path returns it directly.
                if ((dbReader == null) && (oOleDbConnection != null))
                    m_dbConnectionPool.ReturnConnection(oOleDbConnection);
            }

            return dbReader;
        }
    }
}
