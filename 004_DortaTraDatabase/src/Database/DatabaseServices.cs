/*
 * Keeps the application's database connections in static fields: a main connection, an optional
 * archive connection, and a data handle that points at whichever of the two is current, exposed
 * through the nested DB class. Every open goes through Open, which picks an SQLite or Access
 * connection from the path text, rejects read-only, invalid or wrongly typed files, and then runs
 * Upgrade to apply the schema steps whose version threshold is above the stored version. OpenMain,
 * OpenArchive, CloseMain and CloseArchive keep the data handle in step and raise the static
 * events, while failures go out through ErrorOccurred, whose arguments decide between an
 * InvalidOperationException and a false result. CreateArchive copies the open file and strips the
 * copy down to an archive. ConvertAccessToSQLite copies an Access file table by table into a new
 * SQLite file built from a template, reporting progress through TablesUpdate and RecordsUpdate.
 */
#region Enable/Disable Compiler Warnings

#pragma warning disable 1591

#endregion

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bribelio.Core.Collections;
using Bribelio.Core.Operations;
using DortaTra.Core;
using DortaTra.Database.DataSets;
using DortaTra.Database.Databases.SQLite;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.IO;
using Logging;
using Security;

namespace DortaTra.Database.Database
{
    /// <summary>
    /// All state and members are static, so one set of connections and events is shared by the
    /// whole process; every event is raised with a null sender, and the plain EventArgs events pass
    /// EventArgs.Empty.
    /// </summary>
    public class DatabaseServices
    {
        #region Database Utility Methods

        /// <summary>
        /// Passed to every connection Open call in this class and to Compact, so every file opened,
        /// created or converted here must accept this same password.
        /// </summary>
        private const string DB_PASSWORD = "<database-password>";


        /// <summary>
        /// Backing delegates for the public events below; each is null while nobody is subscribed,
        /// which is why every raise site tests for null first.
        /// </summary>
        private static EventHandler<EventArgs> ClosedArchiveEvent;

        private static EventHandler<EventArgs> ClosedMainEvent;

        private static EventHandler<EventArgsDatabaseError> ErrorOccurredEvent;

        /// <summary>
        /// Replaced by a new connection object on each OpenArchive call and never set back to null
        /// by CloseArchive, so after the first archive open it stays non-null even while closed.
        /// </summary>
        private static DatabaseConnection m_dbArchive;

        /// <summary>
        /// What DB.Data hands out: it becomes m_dbArchive after a successful OpenArchive, and is
        /// set back to m_dbMain by a successful OpenMain and by every CloseArchive call that finds
        /// an archive field.
        /// </summary>
        private static DatabaseConnection m_dbData;

        /// <summary>
        /// Replaced with a new connection object by OpenMain and ResetLocationTableRows, both
        /// through Open by ref; Open and Upgrade compare a connection against this field to decide
        /// whether main-only rules apply.
        /// </summary>
        private static DatabaseConnection m_dbMain;

        private static EventHandler<EventArgs> OpenedArchiveEvent;

        private static EventHandler<EventArgs> OpenedMainEvent;

        private static EventHandler<EventArgsDatabaseMessage> SendingMessageEvent;

        /// <summary>
        /// Raised by ConvertAccessToSQLite once with CurrentValue 0 and MaxValue set to the number
        /// of Access tables, then once per table with CurrentValue counting 1, 2 and so on up to
        /// that total; the same args object is reused every time.
        /// </summary>
        private static EventHandler<EventArgsDatabaseMigration> TablesUpdateEvent;

        /// <summary>
        /// Raised by MigrateTable for each table that has rows: first with CurrentValue 0 and
        /// MaxValue from a COUNT(*) query, then after each 10000-row batch, and once more with the
        /// final record count.
        /// </summary>
        private static EventHandler<EventArgsDatabaseMigration> RecordsUpdateEvent;


        public static event EventHandler<EventArgs> ClosedArchive
        {
            add { ClosedArchiveEvent += value; }
            remove { ClosedArchiveEvent -= value; }
        }

        public static event EventHandler<EventArgs> ClosedMain
        {
            add { ClosedMainEvent += value; }
            remove { ClosedMainEvent -= value; }
        }

        /// <summary>
        /// Open and OpenArchive read ThrowExceptionEnabled from the args after raising this event,
        /// and throw InvalidOperationException with the same message when it is set; otherwise they
        /// return false.
        /// </summary>
        public static event EventHandler<EventArgsDatabaseError> ErrorOccurred
        {
            add { ErrorOccurredEvent += value; }
            remove { ErrorOccurredEvent -= value; }
        }

        public static event EventHandler<EventArgs> OpenedArchive
        {
            add { OpenedArchiveEvent += value; }
            remove { OpenedArchiveEvent -= value; }
        }

        public static event EventHandler<EventArgs> OpenedMain
        {
            add { OpenedMainEvent += value; }
            remove { OpenedMainEvent -= value; }
        }

        /// <summary>
        /// Raised only when Upgrade renames a version 1 archive file, carrying a formatted message
        /// that names the new path.
        /// </summary>
        public static event EventHandler<EventArgsDatabaseMessage> SendingMessage
        {
            add { SendingMessageEvent += value; }
            remove { SendingMessageEvent -= value; }
        }

        public static event EventHandler<EventArgsDatabaseMigration> TablesUpdate
        {
            add
            {
                // Delegate.Combine and Delegate.Remove are what += and -= compile to for
                // delegates, so these accessors work the same way as the shorter ones above.
                TablesUpdateEvent = (EventHandler<EventArgsDatabaseMigration>)Delegate.Combine(TablesUpdateEvent, value);
            }
            remove
            {
                TablesUpdateEvent = (EventHandler<EventArgsDatabaseMigration>)Delegate.Remove(TablesUpdateEvent, value);
            }
        }

        public static event EventHandler<EventArgsDatabaseMigration> RecordsUpdate
        {
            add
            {
                RecordsUpdateEvent = (EventHandler<EventArgsDatabaseMigration>)Delegate.Combine(RecordsUpdateEvent, value);
            }
            remove
            {
                RecordsUpdateEvent = (EventHandler<EventArgsDatabaseMigration>)Delegate.Remove(RecordsUpdateEvent, value);
            }
        }

        /// <summary>
        /// Private so the class cannot be instantiated; it is used only through its static members.
        /// </summary>
        private DatabaseServices()
        {
        }

        /// <summary>
        /// Returns false without raising anything when no archive has ever been opened. Otherwise
        /// the result is that of Close on the archive connection, and the data handle falls back to
        /// main whether or not the close succeeded; ClosedArchive is raised only on success.
        /// OpenMain calls this on every open, so opening main always detaches the data handle from
        /// the archive.
        /// </summary>
        public static bool CloseArchive()
        {
            if (m_dbArchive == null)
                return false;

            bool retVal = m_dbArchive.Close();
            m_dbData = m_dbMain;

            if (retVal && ClosedArchiveEvent != null)
            {
                ClosedArchiveEvent(null, EventArgs.Empty);
            }
            return retVal;
        }

        /// <summary>
        /// Returns false when main was never opened, is already closed, or refuses to close; in
        /// those cases any archive is left as it is and ClosedMain is not raised. On success any
        /// archive is closed too through CloseArchive, which also points the data handle back at
        /// main.
        /// </summary>
        public static bool CloseMain()
        {
            if (m_dbMain == null)
                return false;

            if (m_dbMain.IsClosed())
                return false;

            // Attempt to close main.

            if (m_dbMain.Close() == false)
                return false;

            // Auto close archive too if open.

            CloseArchive();

            // Fire event.

            if (ClosedMainEvent != null)
            {
                // Raised after CloseArchive has run, so ClosedArchive handlers, if any fire, run
                // before ClosedMain handlers.
                ClosedMainEvent(null, EventArgs.Empty);
            }

            // Return success.

            return true;
        }

        /// <summary>
        /// Delegates to the connection's own Compact when the connection reports support for it,
        /// passing the shared password; otherwise returns false without touching the file.
        /// CreateArchive ignores the result, so a connection without compaction still yields a
        /// successful archive.
        /// </summary>
        public static bool Compact(DatabaseConnection dbConn, string sPathFile)
        {
            if (dbConn.SupportsCompact)
            {
                return dbConn.Compact(DB_PASSWORD); 
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// The database is closed, copied byte for byte to sTargetFile (replacing any existing
        /// file) and then reopened. The copy is then turned into an archive by dropping the
        /// main-only tables, stamping the newest dortatra row with the archive type, and
        /// compacting it.
        /// </summary>
        public static OperationResult CreateArchive(DatabaseConnection dbConn, string sTargetFile)
        {
            DatabaseConnection dbArchive = null;
            string sCurrentFile = string.Empty;
            string sMessage = string.Empty;

            // Test against contract.

            if (dbConn == null)
                throw new ArgumentNullException("dbConn");

            if (string.IsNullOrEmpty(sTargetFile))
                throw new ArgumentNullException("sTargetFile");

            // Only the current main or archive connection is accepted, because the finally block
            // below uses IsArchiveRef to pick which static field to reopen; any other connection
            // would have its file reopened as main.
            if (!IsKnown(dbConn))
            {
                sMessage = "Cannot archive an unknown database connection.";
                throw new ArgumentException(sMessage, "dbConn");
            }

            // Is current database open?

            if (!dbConn.IsOpen())
            {
                // A closed connection is reported as a failed result rather than an exception,
                // unlike the argument checks above.
                sMessage = Convert.ToString(Strings.ErrorDatabaseCannotArchiveWhenClosed);
                return OperationResults.FailedWith(sMessage);
            }

            // Get current file name
            sCurrentFile = dbConn.PathFileName;

            // Close current file and copy
            try
            {
                // The file is closed before copying, so the copy is taken from a file the
                // connection no longer holds open. Whatever happens here, the finally block
                // reopens the last file, through OpenArchive if dbConn is the archive field and
                // through OpenMain otherwise, which also closes any open archive. Both go through
                // Open, which puts a new connection object into the static field, so the dbConn
                // the caller passed in is not the live connection afterwards.
                dbConn.Close();

                // An existing target is deleted first because File.Copy without the overwrite flag
                // throws when the target file exists.
                if (File.Exists(sTargetFile))
                    File.Delete(sTargetFile);

                File.Copy(sCurrentFile, sTargetFile);
            }
            catch (Exception exp)
            {
                // Any I/O failure, such as a locked file, a missing folder or denied access, is
                // logged and returned as a failed result; the finally block still reopens the
                // source before the return completes.
                DiagnosticServices.Log(exp);
                return OperationResults.FailedWith(exp.Message);
            }
            finally
            {
                // Reopen the database that was closed
                if (IsArchiveRef(dbConn))
                    OpenArchive(dbConn.LastPathFileName);
                else
                    OpenMain(dbConn.LastPathFileName);
            }

            // Open newly archived file and remove tables
            dbArchive = null;

            // Opened through a local variable, so inside Open and Upgrade this connection equals
            // neither m_dbMain nor m_dbArchive: the main-only archive check and every main-only or
            // archive-only upgrade step are skipped for it, and the shared fields and open events
            // are left alone apart from any ErrorOccurred raise. The version row Upgrade may write
            // gets db_type 2, and the UPDATE that follows sets the archive type on the newest row.
            if (Open(ref dbArchive, sTargetFile) == false)
            {
                sMessage = string.Format(Strings.ErrorDatabaseCannotOpenCreatedArchive, sTargetFile);
                return OperationResults.FailedWith(sMessage);
            }

            // Remove exec tables.
            DropTablesToArchive(dbArchive);

            // Change database type
            dbArchive.SqlExecute("UPDATE dortatra SET db_type = " + Convert.ToInt32(DatabaseType.Archive).ToString() +
                       " WHERE db_version = (SELECT MAX(db_version) FROM dortatra)");

            // Compact or cleanup database
            Compact(dbArchive, sTargetFile);

            // Close objects
            dbArchive.Close();

            // Log operation
            sMessage = Convert.ToString(Strings.LogDatabaseArchivedFromFileToFile);
            // The log entry names the source path captured before closing and the new archive
            // path, and is written only once every earlier step has returned.
            sMessage = string.Format(sMessage, sCurrentFile, sTargetFile);
            LogServices.Write(LogEntryType.Archive, sMessage, false);

            // Return Result
            return OperationResults.Succeeded;
        }

        /// <summary>
        /// Drops twenty-two named tables, from property through alarm_log_unacked; every table not
        /// named here is kept. Used on a fresh archive copy in CreateArchive and on the SQLite
        /// template when ConvertAccessToSQLite converts an archive.
        /// </summary>
        private static void DropTablesToArchive(DatabaseConnection dbArchive)
        {
            dbArchive.SqlExecute("DROP TABLE property");
            dbArchive.SqlExecute("DROP TABLE user_account");
            dbArchive.SqlExecute("DROP TABLE event_log");

            dbArchive.SqlExecute("DROP TABLE port_serial");
            dbArchive.SqlExecute("DROP TABLE port_ethernet");
            dbArchive.SqlExecute("DROP TABLE port_sensor");
            dbArchive.SqlExecute("DROP TABLE driver");
            dbArchive.SqlExecute("DROP TABLE driver_param");

            dbArchive.SqlExecute("DROP TABLE graph");
            dbArchive.SqlExecute("DROP TABLE graph_line");
            dbArchive.SqlExecute("DROP TABLE data_table");
            dbArchive.SqlExecute("DROP TABLE particle_std_report");
            dbArchive.SqlExecute("DROP TABLE particle_std_report_location");
            dbArchive.SqlExecute("DROP TABLE particle_std_report_particle_size");

            dbArchive.SqlExecute("DROP TABLE map");
            dbArchive.SqlExecute("DROP TABLE map_item");

            dbArchive.SqlExecute("DROP TABLE alarm_trigger");
            dbArchive.SqlExecute("DROP TABLE alarm_trigger_data_source");
            dbArchive.SqlExecute("DROP TABLE alarm_log");
            dbArchive.SqlExecute("DROP TABLE alarm_log_ack");
            dbArchive.SqlExecute("DROP TABLE alarm_log_ack_predefined");
            dbArchive.SqlExecute("DROP TABLE alarm_log_unacked");
        }

        private static void AddMissingIndexes(DatabaseConnection dbconnection)
        {
            //table alarm_log
            dbconnection.SqlExecute("CREATE INDEX date_time ON alarm_log ( date_time ); ");

            //table alarm_log_ack
            dbconnection.SqlExecute("CREATE INDEX alarm_data_time ON alarm_log_ack ( alarm_date_time ); ");

            //table data_point
            dbconnection.SqlExecute("CREATE INDEX Data_Set_Id_Date_Time ON data_point ( data_set_id, date_time DESC ); ");

            //table data_set
            dbconnection.SqlExecute("CREATE INDEX location_id ON data_set ( location_id ); ");
            dbconnection.SqlExecute("CREATE INDEX sensor_id ON data_set ( sensor_id ); ");

            //table data_set_list
            dbconnection.SqlExecute("CREATE INDEX list_id ON data_set_list ( list_id ); ");

            //table data_table
            dbconnection.SqlExecute("CREATE INDEX is_public ON data_table ( is_public ); ");
            dbconnection.SqlExecute("CREATE INDEX owner_id ON data_table ( owner_id ); ");

            //table driver_param
            dbconnection.SqlExecute("CREATE INDEX driver_id ON driver_param ( driver_id ); ");

            //table event_log
            dbconnection.SqlExecute("CREATE INDEX date_time_eventlog ON event_log ( date_time ); ");
            dbconnection.SqlExecute("CREATE INDEX datetime_name_type ON event_log ( date_time, type, user_name ); ");
            //table graph
            dbconnection.SqlExecute("CREATE INDEX is_public_graph ON graph ( is_public ); ");
            dbconnection.SqlExecute("CREATE INDEX owner_id_graph ON graph ( owner_id ); ");

            //table graph_line
            dbconnection.SqlExecute("CREATE INDEX graph_id ON graph_line ( graph_id ); ");

            //table map_item
            dbconnection.SqlExecute("CREATE INDEX map_id ON map_item ( map_id ); ");
        }

        /// <summary>
        /// Reference comparison: true only for the exact object currently in m_dbArchive, so a
        /// connection captured before a later OpenArchive call no longer matches. It is also true
        /// when both are null.
        /// </summary>
        public static bool IsArchiveRef(DatabaseConnection dbConn)
        {
            return (dbConn == m_dbArchive);
        }

        /// <summary>
        /// Opens the file into m_dbArchive through Open, which does the read-only, validity and
        /// upgrade work, then insists the file is typed as an archive. A null path returns false
        /// before anything changes; any later failure leaves m_dbArchive holding the new, possibly
        /// closed, connection object.
        /// </summary>
        public static bool OpenArchive(string sPathFile)
        {
            bool retVal = false;
            EventArgsDatabaseError eventOpenError;

            if (sPathFile == null)
                return false;

            // Open archive db connection.
            retVal = Open(ref m_dbArchive, sPathFile);

            // Validate database.

            if (retVal)
            {
                // A valid file that is not an archive is rejected here: ErrorOccurred is raised,
                // the connection is closed through CloseArchive, which resets the data handle to
                // main and may raise ClosedArchive, and then the exception is thrown if the args
                // report ThrowExceptionEnabled.
                if (m_dbArchive.IsArchive() == false)
                {
                    eventOpenError = new EventArgsDatabaseError(Convert.ToString(Strings.ErrorDatabaseFileNotArchiveDatabase));
                    if (ErrorOccurredEvent != null)
                    {
                        ErrorOccurredEvent(null, eventOpenError);
                    }

                    // Close it.
                    CloseArchive();

                    if (eventOpenError.ThrowExceptionEnabled)
                    {
                        throw new InvalidOperationException(eventOpenError.Message);
                    }
                    retVal = false;
                }
            }

            // Assign Rd database handles.

            if (retVal)
            {
                // Only a fully validated archive becomes the data handle, and it is assigned
                // before OpenedArchive is raised, so handlers that read DB.Data already get the
                // archive.
                m_dbData = m_dbArchive;
            }

            // Fire event.

            if (retVal && OpenedArchiveEvent != null)
            {
                OpenedArchiveEvent(null, EventArgs.Empty);
            }
            return retVal;
        }

        /// <summary>
        /// Open replaces m_dbMain first, and CloseArchive then runs whether or not that succeeded,
        /// so a failed main open also drops any open archive and points the data handle at the new,
        /// possibly closed, main connection.
        /// </summary>
        public static bool OpenMain(string sPathFile)
        {
            bool retVal = Open(ref m_dbMain, sPathFile);

            CloseArchive();

            if (retVal == false)
                return false;

            // Assign Rd database handles.

            m_dbData = m_dbMain;

            // Fire event.

            if (OpenedMainEvent != null)
            {
                OpenedMainEvent(null, EventArgs.Empty);
            }

            return true;
        }


        /// <summary>
        /// Builds an SQLite copy of an Access file next to it, at the path from GetSQLitePath, and
        /// fills it table by table. Any exception, including an unmapped column type from GetType
        /// or ProcessDataCol or a missing template file, makes it return false; nothing is logged
        /// and the partly written SQLite file stays on disk. When the Access file fails
        /// validateAccessDatabase no table is migrated and the result is still true.
        /// </summary>
        public static bool ConvertAccessToSQLite(string accessPath, bool archivedDB = false)
        {
            try
            {
                string sqlitePath = GetSQLitePath(accessPath);
                // The template empty_main.db3 from the application's startup folder is copied over
                // any existing file at the target, so each conversion starts from the same schema
                // and starting rows.
                File.Copy(Path.Combine(Application.StartupPath, "empty_main.db3"), sqlitePath, true);

                var sqliteDatabase = new DatabaseConnectionSQLite();
                sqliteDatabase.Open(sqlitePath, DB_PASSWORD);

                if (archivedDB)
                {
                    // For an archive the main-only tables are removed from the template first; the
                    // Access archive itself is not opened through Open, so it is neither validated
                    // as an archive nor upgraded.
                    DropTablesToArchive(sqliteDatabase);
                }
                else
                {
                    // For a main file, opening and closing it through OpenMain runs Open's checks
                    // and Upgrade on the Access file itself, so its schema is brought forward,
                    // with its stored version capped at 709 by Upgrade, before it is read. This
                    // also replaces m_dbMain and closes any open archive. A failure shows up
                    // through ErrorOccurred or a thrown exception, not through the ignored false
                    // result.
                    OpenMain(accessPath);
                    CloseMain();
                }

                var accessDatabase = new DatabaseConnectionAccess();
                // A second, direct Access connection is used for reading, separate from the static
                // main field that was closed just above.
                accessDatabase.Open(accessPath, DB_PASSWORD);


                if (validateAccessDatabase(accessDatabase))
                {
                    short version = accessDatabase.Version;
                    // For stored versions 700 to 799 the column room_flow_rate_units is dropped
                    // from the Access file's particle_std_report before reading, so the source
                    // file itself changes and that column is not carried into SQLite. A failed
                    // drop is swallowed by RemoveTableColumn and the conversion goes on.
                    if (version >= 700 && version < 800)
                    {
                        const string tableName = "particle_std_report";
                        const string column = "room_flow_rate_units";
                        if (accessDatabase.HasTable(tableName))
                        {
                            RemoveTableColumn(tableName, column, accessDatabase);
                        }
                    }

                    // The fourth schema restriction filters on table type "Table", which leaves
                    // out views and system tables; column 2 of each schema row holds the table
                    // name.
                    DataTable schemaTableNames = accessDatabase.GetSchema("Tables", new string[4] {null, null, null, "Table"});
                    List<string> tableNames = new List<string>();
                    for (int i = 0; i < schemaTableNames.Rows.Count; i++)
                    {
                        tableNames.Add(schemaTableNames.Rows[i][2].ToString());
                    }


                    var tableNameEventArgs = new EventArgsDatabaseMigration
                    {
                        CurrentValue = 0,
                        MaxValue = tableNames.Count
                    };
                    if (TablesUpdateEvent != null)
                    {
                        TablesUpdateEvent(null, tableNameEventArgs);
                    }

                    int tableCount = 0;
                    var sqliteConverter = new ConverterSqLite();
                    // tableCount is raised before each table is migrated, so the event for the
                    // first table carries 1 while that table is still to be copied.
                    foreach (string tableName in tableNames)
                    {
                        tableCount++;
                        tableNameEventArgs.CurrentValue = tableCount;
                        if (TablesUpdateEvent != null)
                        {
                            TablesUpdateEvent(null, tableNameEventArgs);
                        }

                        // Rows in these tables are deleted from the SQLite file before migration,
                        // so the Access rows replace whatever the template held there instead of
                        // being added beside it; other tables keep any template rows.
                        if (resetableTables.Contains(tableName))
                        {
                            RemoveTableRows(tableName, sqliteDatabase);
                        }

                        MigrateTable(tableName, accessDatabase, sqliteDatabase, sqliteConverter);
                    }

                    // Both connections are closed only on this success path; an exception jumps
                    // straight to the catch below.
                    accessDatabase.Close();
                    sqliteDatabase.Close();
                }
            }
            catch (Exception exp)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Tables whose template rows are discarded before migration; matched by exact,
        /// case-sensitive name against the names read from the Access schema.
        /// </summary>
        private static string[] resetableTables = { "location", "property", "user_account", "dortatra" };
        /// <summary>
        /// Creates the room table without first checking whether it exists, then adds
        /// location.room_number only when HasColumn reports it missing. Called from Upgrade for
        /// SQLite files below version 800.
        /// </summary>
        private static void AddRoomTable(DatabaseConnection mainDatabase)
        {
            mainDatabase.SqlExecute(@"CREATE TABLE room (id INTEGER PRIMARY KEY ASC, name VARCHAR(64) NOT NULL)");
            if (!mainDatabase.HasColumn("location", "room_number"))
            {
                mainDatabase.SqlExecute("ALTER TABLE location ADD COLUMN \"room_number\" INTEGER;");
            }
        }

        /// <summary>
        /// Adds each of the four notification columns to user_account only when HasColumn reports
        /// it missing, so running it again on an upgraded file adds nothing more. The two flag
        /// columns default to 0.
        /// </summary>
        public static void AddNotificationColumns(DatabaseConnection mainDatabase)
        {
            const string userAccountTable = "user_account";
            if (!mainDatabase.HasColumn(userAccountTable, "email_notification_enabled"))
            {
                mainDatabase.SqlExecute("ALTER TABLE user_account ADD COLUMN email_notification_enabled BOOLEAN DEFAULT 0;");
            }
            if (!mainDatabase.HasColumn(userAccountTable, "email_address"))
            {
                mainDatabase.SqlExecute("ALTER TABLE user_account ADD COLUMN \"email_address\" varchar(255) DEFAULT \"\";");
            }
            if (!mainDatabase.HasColumn(userAccountTable, "sms_notification_enabled"))
            {
                mainDatabase.SqlExecute("ALTER TABLE user_account ADD COLUMN \"sms_notification_enabled\" BOOLEAN DEFAULT 0;");
            }
            if (!mainDatabase.HasColumn(userAccountTable, "phone_number"))
            {
                mainDatabase.SqlExecute("ALTER TABLE user_account ADD COLUMN \"phone_number\" varchar(255) DEFAULT \"\";");
            }
         }


        /// <summary>
        /// Renames every location from its id: for id 7, substr('000' || 7, -3, 3) takes the last
        /// three characters of '0007', giving 'Location 007' and 'LOC007'; for id 1234 only the
        /// last three digits survive, giving 'LOC234'. The file is opened through Open into
        /// m_dbMain, which runs the upgrade, and is closed afterwards, leaving m_dbMain closed and
        /// m_dbData untouched.
        /// </summary>
        public static void ResetLocationTableRows(string sPathDatabase)
        {
            if (Open(ref m_dbMain, sPathDatabase))
            {
                m_dbMain.SqlExecute("update location set Name" +
                                    " = \"Location \" || substr('000' || id, -3, 3), name_short" +
                                    " = \"LOC\" || substr('000' || id, -3, 3)");
                m_dbMain.Close();
            }
        }

        private static int dropTable(string tableName, DatabaseConnectionSQLite sqliteConnection)
        {
            try
            {
                string Statement = "drop table " + tableName + ";";
                return sqliteConnection.SqlExecute(Statement);
            }
            catch (Exception e)
            {
                return 0;
            }
        }

        /// <summary>
        /// Deletes every row of the named table in the SQLite file and returns SqlExecute's result;
        /// any exception is swallowed and 0 is returned.
        /// </summary>
        private static int RemoveTableRows(string tableName, DatabaseConnectionSQLite sqliteConnection)
        {
            try
            {
                string Statement = "delete from " + tableName + ";";
                return sqliteConnection.SqlExecute(Statement);
            }
            catch (Exception e)
            {
                
            }
            return 0;
        }

        /// <summary>
        /// Drops one column from an Access table with ALTER TABLE ... DROP COLUMN; any error is
        /// swallowed and 0 is returned, so the caller carries on with the column still present.
        /// </summary>
        private static int RemoveTableColumn(string tableName, string column, DatabaseConnectionAccess accessConnection)
        {
            try
            {
                string Statement = "ALTER TABLE " + tableName + " DROP COLUMN " + column;
                return accessConnection.SqlExecute(Statement);
            }
            catch (Exception e)
            {
                
            }
            return 0;
        }

        /// <summary>
        /// Extra SQLite indexes created by MigrateTable when it has to create a table itself;
        /// Upgrade's version 803 step drops both by name and creates replacements.
        /// </summary>
        private static string[] indexStatements = new[] {
            "CREATE INDEX alarm_log_dateTime_and_dataSetId_and_id ON alarm_log ( id, date_time, data_set_id ); ",
            "CREATE INDEX data_point_dateTime_and_dataSetId ON data_point ( data_set_id, date_time DESC ); "
        };

        private static string[] indexNames = new[]
        {
            "date_time",
            "alarm_data_time",
            "Data_Set_Id_Date_Time",
            "location_id",
            "sensor_id",
            "list_id",
            "is_public",
            "owner_id",
            "driver_id",
            "date_time_eventlog",
            "datetime_name_type",
            "is_public_graph",
            "owner_id_graph",
            "graph_id",
            "map_id"
        };

        /// <summary>
        /// Selects statements by plain substring match. MigrateTable passes the table name with a
        /// trailing space, so "alarm_log " matches only the first statement, through "ON alarm_log
        /// (", and the table alarm_log_ack matches neither, because "alarm_log_ack " appears in no
        /// statement.
        /// </summary>
        private static List<string> GetIndexStatements(string tableName)
        {
            return indexStatements.Where(st => st.Contains(tableName)).ToList();
        }

        /// <summary>
        /// Copies one Access table into the SQLite file: builds a column list from the OLE DB
        /// schema, creates the table only if SQLite lacks it, then streams the Access rows as
        /// literal INSERT statements in batches. Column order follows ORDINAL_POSITION, and that
        /// same order is used for the SELECT and for every INSERT, so values line up with their
        /// names.
        /// </summary>
        private static void MigrateTable(string tableName, DatabaseConnectionAccess accessDatabase, DatabaseConnectionSQLite sqliteDatabase, ConverterSqLite converter)
        {
            var columnSchemas = accessDatabase.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, new object[] { null, null, tableName, null });
            var columns = new string[columnSchemas.Rows.Count];
            var columnStructure = new string[columnSchemas.Rows.Count];
            foreach (DataRow row in columnSchemas.Rows)
            {
                // ORDINAL_POSITION is 1-based, hence the -1. Each entry is "name TYPE" with the
                // type from GetType, so a column id with DATA_TYPE 3 becomes "id INTEGER"; an
                // unmapped DATA_TYPE throws and ends the whole conversion.
                columns[(long)row["ORDINAL_POSITION"] - 1] = String.Format("{0} {1}", row["COLUMN_NAME"], GetType(int.Parse(row["DATA_TYPE"].ToString())));
                columnStructure[(long)row["ORDINAL_POSITION"] - 1] = row["COLUMN_NAME"].ToString();
            }

            var primaryKeySchema = accessDatabase.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, new object[] { null, null, tableName });
            foreach (DataRow row in primaryKeySchema.Rows)
            {
                // The key's ORDINAL is used as the index into the column list. A key column whose
                // definition contains INTEGER also gets AUTOINCREMENT, so "id INTEGER" becomes "id
                // INTEGER PRIMARY KEY AUTOINCREMENT", while a TEXT key only gets PRIMARY KEY.
                columns[(long)row["ORDINAL"] - 1] += " PRIMARY KEY";
                if(columns[(long)row["ORDINAL"] - 1].Contains("INTEGER"))
                {
                    columns[(long)row["ORDINAL"] - 1] += " AUTOINCREMENT";
                }
            }

            var columnString = String.Join(",", columns);
            var columnNames = String.Join(",", columnStructure);
            // A table already present in the template keeps its own definition and just receives
            // the rows; the built column list and the extra indexes are used only for tables the
            // template lacks.
            if (!sqliteDatabase.HasTable(tableName))
            {
                var createStatement = "Create Table " + tableName + "(" + columnString + ")";
                sqliteDatabase.SqlExecute(createStatement);

                foreach (var createIndexStatement in GetIndexStatements(tableName + " "))
                    sqliteDatabase.SqlExecute(createIndexStatement);
            }

            // Column names are listed explicitly rather than with *, so the reader's field order
            // matches columnNames and the value order ProcRow produces.
            var selectStatement = "SELECT " + columnNames + " FROM " + tableName;
            var tableProperties = accessDatabase.SqlSelect(selectStatement) as OleDbDataReader;
            //
            // table properties
            //
            if (tableProperties != null && tableProperties.HasRows)
            {
                // The count only sizes the progress reports; the copy loop itself runs until the
                // reader is exhausted, whatever the count said.
                var recordCountReader = accessDatabase.SqlSelect("SELECT count(*) as RowCount FROM " + tableName) as OleDbDataReader;
                int recordCount = 0;
                if (recordCountReader.Read())
                {
                    recordCount = (int) recordCountReader.GetValue(0);
                }

                int tableRow = 0;
                // Statements are collected in a fixed buffer of 10000 and sent with SqlExecutes
                // once per full batch. With 25000 rows, batches go out after rows 10000 and 20000
                // with progress 10000 and 20000, the last 5000 are sent after the loop, and the
                // final progress report is 25000.
                var sqliteRows = new string[10000];
                var recordUpdateEventArgs = new EventArgsDatabaseMigration
                {
                    CurrentValue = 0,
                    MaxValue = recordCount
                };

                if (RecordsUpdateEvent != null)
                {
                    RecordsUpdateEvent(null, recordUpdateEventArgs);
                }

                int currentRecord = 0;
                while (tableProperties.Read())
                {
                    currentRecord++;
                    sqliteRows[tableRow] = "insert into " + tableName + " (" + columnNames + ") VALUES " + ProcRow(tableProperties, converter);
                    tableRow++;
                    if (tableRow >= 10000)
                    {
                        recordUpdateEventArgs.CurrentValue = currentRecord;
                        if (RecordsUpdateEvent != null)
                        {
                            RecordsUpdateEvent(null, recordUpdateEventArgs);
                        }
                        sqliteDatabase.SqlExecutes(sqliteRows);
                        // Clearing to null matters because, after the loop, only non-empty slots
                        // are sent; a partly filled last batch must not still hold statements from
                        // the batch before it.
                        Array.Clear(sqliteRows, 0, sqliteRows.Length);
                        tableRow = 0;
                    }
                }

                // Removes the null slots left after the last full batch; when the row count is an
                // exact multiple of 10000 nothing remains and no final call is made.
                sqliteRows = sqliteRows.Where(x => !string.IsNullOrEmpty(x)).ToArray();

                if (sqliteRows.Length > 0)
                {
                    sqliteDatabase.SqlExecutes(sqliteRows);
                }

                recordUpdateEventArgs.CurrentValue = currentRecord;
                if (RecordsUpdateEvent != null)
                {
                    RecordsUpdateEvent(null, recordUpdateEventArgs);
                }
            }
        }

        private static int InsertRows(string[] rows, string tableName, string colNames, DatabaseConnectionSQLite sqLiteDatabase)
        {
            var values = string.Join(",", rows);
            var insertString = "insert into " + tableName + " (" + colNames + ") VALUES" + values;
            return sqLiteDatabase.SqlExecute(insertString);
        }

        private static int InsertRows(List<string> rows, string tableName, string colNames, DatabaseConnectionSQLite sqLiteDatabase)
        {
            var values = string.Join(",", rows);
            var insertString = "insert into " + tableName + " (" + colNames + ") VALUES" + values;
            return sqLiteDatabase.SqlExecute(insertString);
        }

        private static int SetIndex(DatabaseConnectionSQLite sqLiteDatabase)
        {
            var valueString = "CREATE INDEX Data_Set_Id_Date_Time ON data_point ( data_set_id, date_time DESC);";
            try
            {
                return sqLiteDatabase.SqlExecute(valueString);
            }
            catch (Exception e)
            {                
                return 0;
            }
        }

        /// <summary>
        /// Turns the reader's current row into one SQL value tuple, "(v1,v2,...)", in field order,
        /// with each value rendered by ProcessDataCol.
        /// </summary>
        private static string ProcRow(OleDbDataReader data, ConverterSqLite converter)
        {
            string[] rowValues = new string[data.FieldCount];
            for (int i = 0; i < data.FieldCount; i++)
            {
                rowValues[i] = ProcessDataCol(data, i, converter);
            }
            return "(" + string.Join(",", rowValues) + ")";
        }

        /// <summary>
        /// Renders one field as an SQL literal chosen by the reader's .NET field type. A null or
        /// untyped field becomes null, the text O'Brien becomes 'O''Brien', and a DateTime is
        /// written as quoted 'yyyy-MM-dd HH:mm:ss' text in invariant culture. A type not listed
        /// here throws, which ends the whole conversion with false.
        /// </summary>
        private static string ProcessDataCol(OleDbDataReader row, int index, ConverterSqLite converter)
        {
            var fieldType = row.GetFieldType(index);
            if (fieldType == null || row.IsDBNull(index))
            {
                return "null";
            }
            switch (fieldType.Name)
            {
                case "Boolean":
                    // Boolean text comes from the converter and is then wrapped in single quotes.
                    return ("'" + converter.BoolToSql(row.GetBoolean(index)) + "'");
                case "Double":
                    // The double goes through its current-culture text and back before the
                    // converter formats it; an empty or blank result is written as ''.
                    var doubleVal = double.Parse(row[index].ToString());
                    var valueString = converter.FloatToSql(doubleVal);
                    if (!string.IsNullOrWhiteSpace(valueString))
                    {
                        return valueString;
                    }
                    else
                    {
                        return "''";
                    }
                case "Single":
                case "Int32":
                case "Int16":
                    // Single, Int32 and Int16 are written in invariant culture, so a Single 1.5
                    // becomes 1.5 even where the current culture uses a decimal comma.
                    valueString = Convert.ToString(row[index], CultureInfo.InvariantCulture);
                    if (!string.IsNullOrWhiteSpace(valueString))
                    {
                        return valueString;
                    }
                    else
                    {
                        return "''";
                    }
                case "Byte":
                    {
                        try
                        {
                            // The byte is cast to sbyte in the default unchecked context, so 100
                            // stays 100 while 200 becomes -56; any failure while reading yields
                            // ''.
                            sbyte val = (sbyte)row.GetByte(index);
                            valueString = val.ToString();
                            return string.IsNullOrWhiteSpace(valueString) ? "''" : valueString;
                        }
                        catch (Exception e)
                        {
                            return "''";
                        }
                    }
                case "String":
                    valueString = row[index].ToString();
                    valueString = valueString.Replace("'", "''");
                    return ("'" + valueString + "'");
                case "DateTime":
                    return ("'" + row.GetDateTime(index).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'");
                default:
                    throw new Exception("UnknownType");
            }
        }

        /// <summary>
        /// Maps the DATA_TYPE codes from the OLE DB column schema to the SQLite type names used in
        /// CREATE TABLE; for example 2, 3 and 17 all give INTEGER and 130 gives TEXT. Any other
        /// code throws.
        /// </summary>
        public static string GetType(int accessType)
        {
            switch (accessType)
            {
                case 11:
                    return "BOOLEAN";
                case 2:
                case 3:
                case 17:
                    return "INTEGER";
                case 130:
                    return "TEXT";
                case 7:
                    return "DATETIME";
                case 4:
                case 5:
                    return "REAL";
                default:
                    throw new Exception("UnknownType");
            }
        }

        /// <summary>
        /// A file counts as valid only if it is open and its dortatra table returns at least one
        /// row.
        /// </summary>
        private static bool validateAccessDatabase(DatabaseConnectionAccess accessDatabase)
        {
            if (!accessDatabase.IsOpen())
            {
                return false;
            }
            var selectStmt = "Select * from dortatra";
            var result = accessDatabase.SqlSelect(selectStmt) as OleDbDataReader;
            if (result != null && result.HasRows && result.Read())
            {

                // Main database found and validated

                return true;
            }
            return false;
        }


        /// <summary>
        /// Extension pairs used by GetSQLitePath: a main .mdb maps to .db3 and an archive .dat to
        /// .da3. Upgrade also tests paths for .db3 and appends .dat when renaming a version 1
        /// archive.
        /// </summary>
        const string mainAccessExtention = ".mdb";
        const string mainSQLiteExtention = ".db3";
        const string archiveAccessExtention = ".dat";
        const string archiveSQLiteExtention = ".da3";
        public static string GetSQLitePath(string accessPath)
        {
            string sqlitePath = accessPath;

            int length = accessPath.Length;
            // The test looks for the extension anywhere in the path, ignoring case, while the
            // removal always strips the final four characters; plant.MDB becomes plant.db3 and
            // archive.dat becomes archive.da3. A path matching neither extension is returned
            // unchanged.
            if (accessPath.IndexOf(mainAccessExtention, StringComparison.OrdinalIgnoreCase) >= 0)
            {
                sqlitePath = accessPath.Remove(length - mainAccessExtention.Length, mainAccessExtention.Length);

                return sqlitePath + mainSQLiteExtention;
            }
            if (accessPath.IndexOf(archiveAccessExtention, StringComparison.OrdinalIgnoreCase) >= 0)
            {
                sqlitePath = accessPath.Remove(length - archiveAccessExtention.Length, archiveAccessExtention.Length);

                return sqlitePath + archiveSQLiteExtention;
            }

            return sqlitePath;
        }

        /// <summary>
        /// Reference test against both static connections; CreateArchive uses it to refuse any
        /// other connection.
        /// </summary>
        private static bool IsKnown(DatabaseConnection dbConn)
        {
            if (dbConn == m_dbMain || dbConn == m_dbArchive)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Shared opener behind OpenMain, OpenArchive, CreateArchive and ResetLocationTableRows. It
        /// assigns a new connection object to the ref target before any check, so when called with
        /// a static field, that field already holds the new object during Upgrade's comparisons.
        /// Each failure raises ErrorOccurred, closes the connection if it was opened, throws
        /// InvalidOperationException if the args report ThrowExceptionEnabled, and otherwise
        /// returns false.
        /// </summary>
        private static bool Open(ref DatabaseConnection dbConn, string sPathFile)
        {
            // A null path returns false with the ref target unchanged. After that the connection
            // type is chosen by substring: any path containing db3 or da3 anywhere gets an SQLite
            // connection, and every other path an Access connection.
            if (sPathFile == null)
            {
                return false;
            }

            // Determine if sqlite file or access.

            if (sPathFile.Contains("db3") || sPathFile.Contains("da3") ) {
                // Create database conection for sqlite.
                dbConn = new DatabaseConnectionSQLite();
            } else {
                // Create database connection for mdb file.
                dbConn = new DatabaseConnectionAccess();
            }

            // Examine file attributes

            try
            {
                // A read-only file is refused before any open attempt. If the attribute lookup
                // itself fails, for example because the file does not exist, the exception is
                // logged and the open is still attempted below, so that failure is then reported
                // as unable to open.
                if ((File.GetAttributes(sPathFile) & (FileAttributes.ReadOnly)) != 0)
                {
                    // Fire error event

                    var openError = new EventArgsDatabaseError(Convert.ToString(Strings.ErrorDatabaseIsReadOnly));
                    if (ErrorOccurredEvent != null)
                    {
                        ErrorOccurredEvent(null, openError);
                    }

                    if (openError.ThrowExceptionEnabled)
                    {
                        throw new InvalidOperationException(openError.Message);
                    }
                    return false;
                }
            }
            catch (InvalidOperationException)
            {
                // Rethrown so the exception requested through ThrowExceptionEnabled above is not
                // swallowed by the general catch that follows.
                throw;
            }
            catch (Exception exp)
            {
                DiagnosticServices.Log(exp);
            }

            // Force close database

            dbConn.Close();

            // The fresh object is closed first and then opened with the shared password; a failed
            // open raises the unable-to-open error and returns or throws without a further close.
            if (dbConn.Open(sPathFile, DB_PASSWORD) == false)
            {
                EventArgsDatabaseError openError = new EventArgsDatabaseError(
                    Convert.ToString(Strings.ErrorDatabaseUnableToOpenDatabase));
                if (ErrorOccurredEvent != null)
                {
                    ErrorOccurredEvent(null, openError);
                }

                if (openError.ThrowExceptionEnabled)
                {
                    throw new InvalidOperationException(openError.Message);
                }

                return false;
            }

            // Validate database.

            if (dbConn.IsValid() == false)
            {
                // A file that opens but fails IsValid is closed before the error may be thrown, so
                // no rejected connection is left open.
                EventArgsDatabaseError openError = new EventArgsDatabaseError(
                    Convert.ToString(Strings.ErrorDatabaseFileNotDortaTraDatabase));
                if (ErrorOccurredEvent != null)
                {
                    ErrorOccurredEvent(null, openError);
                }

                // Close it.

                dbConn.Close();

                if (openError.ThrowExceptionEnabled)
                {
                    throw new InvalidOperationException(openError.Message);
                }
                return false;
            }

            // Opening an archive file as main is refused. Because the ref parameter aliases the
            // field, dbConn == m_dbMain holds exactly for the calls from OpenMain and
            // ResetLocationTableRows.
            if ((dbConn == m_dbMain) && (dbConn.IsArchive()))
            {
                EventArgsDatabaseError eventOpenError = new EventArgsDatabaseError(
                    Convert.ToString(Strings.ErrorDatabaseCantStartupWithArchiveDatabase));
                if (ErrorOccurredEvent != null)
                {
                    ErrorOccurredEvent(null, eventOpenError);
                }

                // Close it.

                dbConn.Close();

                if (eventOpenError.ThrowExceptionEnabled)
                {
                    throw new InvalidOperationException(eventOpenError.Message);
                }
                return false;
            }

            // Upgrade database, if needed.

            if (Upgrade(dbConn, sPathFile) == false)
            {
                // Upgrade runs last, on a connection already known to be valid and correctly
                // typed; if it returns false the connection is closed and the upgrade error is
                // raised. Upgrade may itself close and reopen the connection when it renames an
                // old archive.
                EventArgsDatabaseError eventOpenError = new EventArgsDatabaseError(
                    Convert.ToString(Strings.ErrorDatabaseFailedToUpgrade));
                if (ErrorOccurredEvent != null)
                {
                    ErrorOccurredEvent(null, eventOpenError);
                }

                // Close it.

                dbConn.Close();

                if (eventOpenError.ThrowExceptionEnabled)
                {
                    throw new InvalidOperationException(eventOpenError.Message);
                }

                return false;
            }
            return true;
        }

        /// <summary>
        /// Moves a file. Null or empty paths return false without touching the disk, and any
        /// File.Move exception, such as one for an existing target, is logged and turned into
        /// false.
        /// </summary>
        private static bool Rename(string sPathFileOld, string sPathFileNew)
        {
            if (sPathFileOld == null || sPathFileNew == null)
                return false;

            if (sPathFileOld.Length <= 0 || sPathFileNew.Length <= 0)
                return false;

            try
            {
                File.Move(sPathFileOld, sPathFileNew);
            }
            catch (Exception exp)
            {
                DiagnosticServices.Log(exp);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Applies, in ascending order, every schema step whose threshold is above the version
        /// stored in the file, so a file at 150 goes through every block while one at 704 starts at
        /// the 708 block. Many steps apply only when dbConn is the main field, and the
        /// 800-and-later steps only to SQLite files. Returns false only for the contract checks
        /// below; the only statement result it uses is the map_item delete count.
        /// </summary>
        private static bool Upgrade(DatabaseConnection dbConn, string sPathFile)
        {
            bool  isSqlite = sPathFile.Contains(mainSQLiteExtention);  

            StringSet setMessageExtra = new StringSet();
            string sMessage = string.Empty;
            string sPathFileNew = string.Empty;
            string sqlFieldName = string.Empty;
            int iDot = 0;
            short iVersionIs = 0;
            byte dbType = 0;

            // Test against contract.

            if (dbConn == null || sPathFile == null)
                return false;

            if (sPathFile.Length <= 0)
                return false;

            // These contract failures make Open report a failed upgrade and close the connection.
            if (dbConn.IsOpen() == false)
                return false;

            // Determine the current database version.

            short iVersionWas = dbConn.Version;


            // Determine the current assembly version.

            iVersionIs = Convert.ToInt16(Deployment.DeploymentServices.CurrentApplicationVersion.Major *
                                         100);
            // The target version is Major * 100 + Minor of the running application, so version 8.5
            // gives 805. The stored version is read once, before any step, and every block below
            // tests that same value.
            iVersionIs = Convert.ToInt16(iVersionIs + Convert.ToInt16(Deployment.DeploymentServices.CurrentApplicationVersion.Minor));

            // Add version specific database changes.

            #region Version 1 Upgrades

            if (iVersionWas < 200)
            {
                // These version 1 steps use Access SQL such as BYTE, BIT and DROP INDEX ... ON,
                // and the ones outside the main and archive checks run for every file below 200.
                dbConn.SqlExecute("ALTER TABLE dortatra ADD db_type BYTE");
                dbConn.SqlExecute("ALTER TABLE data_set ADD is_virtual BIT NOT NULL");

                dbConn.SqlExecute("DROP INDEX id ON data_point");
                dbConn.SqlExecute("DROP INDEX data_set_id ON data_point");
                dbConn.SqlExecute("DROP INDEX date_time ON data_point");
                dbConn.SqlExecute("CREATE INDEX datetime_datasetid " +
                         "ON data_point (date_time, data_set_id)");
                dbConn.SqlExecute("DROP INDEX id ON dortatra");

                // Create unique tables to each database type.

                if (dbConn == m_dbMain)
                {
                    // Create new tables in main database.

                    dbConn.SqlExecute("CREATE TABLE event_log (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "date_time DATETIME NOT NULL, " +
                                         "type BYTE NOT NULL, " +
                                         "user_name VARCHAR(64) NOT NULL, " +
                                         "message VARCHAR(255), " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX date_time " +
                                            "ON event_log (date_time)");
                    dbConn.SqlExecute("CREATE INDEX datetime_name_type " +
                                         "ON event_log (date_time, user_name, type)");
                    dbConn.SqlExecute("CREATE TABLE user_account (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "enabled BIT NOT NULL, " +
                                         "authority BYTE NOT NULL, " +
                                         "name_login VARCHAR(32) NOT NULL, " +
                                         "name_full VARCHAR(64) NOT NULL, " +
                                         "description VARCHAR(64), " +
                                         "password_enabled BIT NOT NULL, " +
                                         "password_login VARCHAR(32) NOT NULL, " +
                                         "password_modify_date DATETIME NOT NULL, " +
                                         "password_expires SMALLINT NOT NULL, " +
                                         "password_change_on_login BIT NOT NULL, " +
                                         "auto_logout_time SMALLINT NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id), " +
                                         "CONSTRAINT name_login UNIQUE (name_login))");


                    // Convert tables in main database.

                    dbConn.SqlExecute("DROP INDEX id ON data_set");
                    dbConn.SqlExecute("DROP INDEX channel_id ON data_set");
                    dbConn.SqlExecute("DROP INDEX sensor_type_id ON data_set");
                    dbConn.SqlExecute("DROP INDEX id ON location");
                    dbConn.SqlExecute("DROP INDEX name ON property");
                    dbConn.SqlExecute("DROP INDEX id ON sensor");

                    // Populate new fields in main database property table.

                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('login_enable', '0')");
                    // Seeds property rows as name/val text pairs, all values stored as strings;
                    // for example login_enable starts as '0' and hints_enable as '1'.
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('login_enter_name', '0')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('signature_show_name', '1')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('signature_show_line', '1')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_concentration', '19')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_sample_volume', '13')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_sample_time', '3')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_temperature', '6')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_air_velocity', '21')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('units_diff_pressure', '23')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('hints_enable', '1')");

                    // Create default users.

                    ConfigUser userConfig = new ConfigUser();
                    if (userConfig != null)
                    {
                        // Two default accounts are added through UserServices: admin with God
                        // authority, an empty password and a forced change at login, and user with
                        // passwords disabled; both get an AutoLogoutTime of 10.
                        userConfig.Enabled = true;
                        userConfig.Authority = UserAuthorities.God;
                        userConfig.NameLogin = "admin";
                        userConfig.NameFull = "Administrator";
                        userConfig.Description = "The DortaTra administrator.";
                        userConfig.PasswordEnabled = true;
                        userConfig.PasswordLogin = string.Empty;
                        userConfig.PasswordModifyDate = DateTime.Now;
                        userConfig.PasswordExpires = 0;
                        userConfig.PasswordChangeOnLogin = true;
                        userConfig.AutoLogoutTime = 10;
                        UserServices.Items.Add(userConfig);
                    }
                    
                    userConfig = new ConfigUser();
                    if (userConfig != null)
                    {
                        userConfig.Enabled = true;
                        userConfig.Authority = UserAuthorities.User;
                        userConfig.NameLogin = "user";
                        userConfig.NameFull = "User";
                        userConfig.Description = "The DortaTra user.";
                        userConfig.PasswordEnabled = false;
                        userConfig.PasswordLogin = string.Empty;
                        userConfig.PasswordModifyDate = DateTime.Now;
                        userConfig.PasswordExpires = 0;
                        userConfig.PasswordChangeOnLogin = false;
                        userConfig.AutoLogoutTime = 10;
                        UserServices.Items.Add(userConfig);
                    }

                    // Convert virtual data sets to new virtual data set types.

                    UpgradeVirtualSetsTo_v2_0();
                }

                // In archive database, drop table no longer used.

                if (dbConn == m_dbArchive)
                {
                    // Remove table needless in archive database.

                    dbConn.SqlExecute("DROP TABLE property");

                    // Change database file name from mdb to dat.

                    sPathFileNew = sPathFile;
                    // Builds the new archive path: for plant.mdb the last dot is found, the three
                    // characters after it match mdb ignoring case, the name is cut to plant and
                    // .dat is appended. Any other extension is kept with .dat added after it, so
                    // plant.old becomes plant.old.dat, and a name with no dot just gets .dat.
                    iDot = sPathFileNew.LastIndexOf('.');
                    if (iDot > 0)
                    {
                        if (string.Compare(sPathFileNew, iDot + 1, "mdb", 0, "mdb".Length, true) == 0)
                        {
                            sPathFileNew = sPathFileNew.Substring(0, iDot);
                        }
                    }
                    sPathFileNew = sPathFileNew + archiveAccessExtention;

                    // Rename file to archive extension.

                    dbConn.Close();

                    // The connection is closed so the file can be moved. On success the user is
                    // told through SendingMessage, the rename is logged, and the new path is the
                    // one reopened and later named in the upgrade log entry; if the move fails the
                    // original path is reopened.
                    if (Rename(sPathFile, sPathFileNew))
                    {
                        // Alert user.

                        sMessage = Convert.ToString(Strings.MessageDatabaseArchiveUpgradedAndRenamed);
                        sMessage = string.Format(sMessage, sPathFileNew);
                        if (SendingMessageEvent != null)
                        {
                            SendingMessageEvent(null,
                                new EventArgsDatabaseMessage(sMessage));
                        }


                        // Log it too.

                        sMessage = Convert.ToString(Strings.LogDatabaseArchiveV1Renamed);
                        sMessage = string.Format(sMessage, sPathFile, sPathFileNew);
                        LogServices.Write(NonUserNames.System, LogEntryType.Modify,
                            sMessage, false);

                        // Assign new filename.

                        sPathFile = sPathFileNew;
                    }

                    // Reopen database.

                    dbConn.Open(sPathFile, DB_PASSWORD);
                }
            }

            #endregion Version 1 Upgrades

            #region Version 3 Upgrades

            // Port and driver tables are created only in main files, so an archive below 300 gets
            // nothing from this block.
            if (iVersionWas < 300)
            {
                // Create tables required by database version 3.

                if(dbConn == m_dbMain)
                {
                    dbConn.SqlExecute("CREATE TABLE port_serial (" +
                         "id INTEGER NOT NULL, " +
                         "baud_rate BYTE NOT NULL, " +
                         "data_bits BYTE NOT NULL, " +
                         "stop_bits BYTE NOT NULL, " +
                         "parity BYTE NOT NULL, " +
                         "enable BYTE NOT NULL, " +
                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE TABLE port_sensor (" +
                                       "id INTEGER NOT NULL, " +
                                       "port_type BYTE NOT NULL, " +
                                       "port_id INTEGER NOT NULL, " +
                                       "enable BYTE NOT NULL, " +
                                       "sensor_address SMALLINT, " +
                                       "location_id INTEGER NOT NULL, " +
                                       "driver_id INTEGER NOT NULL, " +
                                       "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX port_type_id " + "ON port_sensor (port_type, port_id)");

                    dbConn.SqlExecute("CREATE TABLE driver (" +
                                         "id INTEGER NOT NULL, " +
                                         "type SMALLINT NOT NULL, " +
                                         "is_shared BYTE, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE TABLE driver_param (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "driver_id INTEGER NOT NULL, " +
                                         "name VARCHAR(64) NOT NULL, " +
                                         "val VARCHAR(64) NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX driver_id " +
                                      "ON driver_param (driver_id)");

                    // Add new fields to main database property table.

                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('login_on_startup', '0')");
                }
            }

            
            // data_set_list and its index are created in every file below 301, archives included,
            // while the graph and data_table tables and the new property rows are main-only.
            if (iVersionWas < 301)
            {
                // Create tables required by database version 3.1.

                dbConn.SqlExecute("CREATE TABLE data_set_list (" + 
                    "id INTEGER IDENTITY NOT NULL, " +
                    "list_id INTEGER NOT NULL, " +
                    "data_set_id INTEGER NOT NULL, " +
                    "data_order SMALLINT NOT NULL, " +
                    "param1 VARCHAR(32), " +
                    "param2 VARCHAR(32), " +
                    "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                dbConn.SqlExecute("CREATE INDEX list_id ON data_set_list (list_id)");

                if(dbConn == m_dbMain)
                {
                    dbConn.SqlExecute("CREATE TABLE graph (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "owner_id INTEGER NOT NULL, " +
                                        "is_public BYTE NOT NULL, " +
                                        "name VARCHAR(32) NOT NULL, " +
                                        "show_instrument BYTE NOT NULL, " +
                                        "show_location BYTE NOT NULL, " +
                                        "show_channel BYTE NOT NULL, " +
                                        "duration_type BYTE NOT NULL, " +
                                        "static_start_time DATETIME NOT NULL, " +
                                        "static_end_time DATETIME NOT NULL, " +
                                        "rolling_duration INTEGER NOT NULL, " +
                                        "data_set_list_id INTEGER NOT NULL, " +
                                        "left_axis_scale BYTE NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX owner_id ON graph (owner_id)");
                    dbConn.SqlExecute("CREATE INDEX is_public ON graph (is_public)");

                    dbConn.SqlExecute("CREATE TABLE graph_line (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "graph_id INTEGER NOT NULL, " +
                                        "enable BYTE NOT NULL, " +
                                        "axis BYTE NOT NULL, " +
                                        "type SMALLINT NOT NULL, " +
                                        "line_value DOUBLE NOT NULL, " +
                                        "param1 VARCHAR(32) NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX graph_id ON graph_line (graph_id)");

                    dbConn.SqlExecute("CREATE TABLE data_table (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "owner_id INTEGER NOT NULL, " +
                                        "is_public BYTE NOT NULL, " +
                                        "name VARCHAR(32) NOT NULL, " +
                                        "show_instrument BYTE NOT NULL, " +
                                        "show_location BYTE NOT NULL, " +
                                        "show_channel BYTE NOT NULL, " +
                                        "duration_type BYTE NOT NULL, " +
                                        "static_start_time DATETIME NOT NULL, " +
                                        "static_end_time DATETIME NOT NULL, " +
                                        "rolling_duration INTEGER NOT NULL, " +
                                        "data_set_list_id INTEGER NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX owner_id ON data_table (owner_id)");
                    dbConn.SqlExecute("CREATE INDEX is_public ON data_table (is_public)");

                    // Add new fields in main database locations table.

                    dbConn.SqlExecute("ALTER TABLE location ADD name_short VARCHAR(8)");

                    // Add new fields to main database property table.

                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('download_port', '1')");
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES ('download_address', '0')");
                }

            }

            #endregion Version 3 Upgrades


            #region Version 5 Upgrades

            // The main-only block adds report, alarm, map and Ethernet port tables; the three
            // column additions after it apply to archives as well.
            if (iVersionWas < 500)
            {
                // Create tables required by database version 5.

                if (dbConn == m_dbMain)
                {
                    // Here the property name is quoted through the connection's converter instead
                    // of being written as a literal inside the SQL text.
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES (" + dbConn.Convert.StringToSql("login_authenticate") + ", '1')");

                    dbConn.SqlExecute("ALTER TABLE graph ADD right_axis_scale BYTE");
                    dbConn.SqlExecute("ALTER TABLE graph ADD right_data_set_list_id INTEGER");
                    dbConn.SqlExecute("ALTER TABLE graph_line ADD line_style BYTE");
                    dbConn.SqlExecute("ALTER TABLE graph_line ADD line_width BYTE");
                    dbConn.SqlExecute("ALTER TABLE port_serial ADD com_port SMALLINT");

                    dbConn.SqlExecute("CREATE TABLE port_ethernet (" +
                                        "id INTEGER NOT NULL, " +
                                        "ip_address VARCHAR(64) NOT NULL, " +
                                        "port INTEGER NOT NULL, " +
                                        "enable BYTE NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");


                    dbConn.SqlExecute("CREATE TABLE particle_std_report (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "owner_id INTEGER NOT NULL, " +
                                        "is_public BYTE NOT NULL, " +
                                        "name VARCHAR(32) NOT NULL, " +
                                        "static_start_time DATETIME NOT NULL, " +
                                        "static_end_time DATETIME NOT NULL, " +
                                        "standard_type VARCHAR(32) NOT NULL, " +
                                        "class_level VARCHAR(32) NOT NULL, " +
                                        "room_area DOUBLE NOT NULL, " +
                                        "room_area_units VARCHAR(8) NOT NULL, " +
                                        "room_air_flow BYTE NOT NULL, " +
                                        "room_status BYTE NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE particle_std_report_location (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "std_report_id INTEGER NOT NULL, " +
                                         "location_id INTEGER NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX std_report_id " +
                         "ON particle_std_report_location (std_report_id)");

                    dbConn.SqlExecute("CREATE TABLE particle_std_report_particle_size (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "std_report_id INTEGER NOT NULL, " +
                                         "particle_size VARCHAR(8) NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX std_report_id " +
                                        "ON particle_std_report_particle_size (std_report_id)");


                    dbConn.SqlExecute("CREATE TABLE alarm_trigger (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "name VARCHAR(32) NOT NULL, " +
                                        "enabled BYTE NOT NULL, " +
                                        "units VARCHAR(8) NOT NULL, " +
                                        "alarm_high_enabled BYTE NOT NULL, " +
                                        "alarm_low_enabled BYTE NOT NULL, " +
                                        "warning_high_enabled BYTE NOT NULL, " +
                                        "warning_low_enabled BYTE NOT NULL, " +
                                        "alarm_high_value DOUBLE NOT NULL, " +
                                        "alarm_low_value DOUBLE NOT NULL, " +
                                        "warning_high_value DOUBLE NOT NULL, " +
                                        "warning_low_value DOUBLE NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE alarm_trigger_data_source (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "alarm_trigger_id INTEGER NOT NULL, " +
                                        "source_type VARCHAR(32) NOT NULL, " +
                                        "param1 VARCHAR(32) NOT NULL, " +
                                        "param2 VARCHAR(32) NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE alarm_log (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "date_time DATETIME NOT NULL, " +
                                        "alarm_status BYTE NOT NULL, " +
                                        "alarm_status_last BYTE NOT NULL, " +
                                        "data_set_id INTEGER NOT NULL, " +
                                        "message VARCHAR(255), " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX date_time " +
                                        "ON alarm_log (date_time)");
                    dbConn.SqlExecute("CREATE TABLE alarm_log_ack (" +
                                        "id INTEGER IDENTITY NOT NULL, " +
                                        "alarm_log_id INTEGER NOT NULL, " +
                                        "data_set_id INTEGER NOT NULL, " +
                                        "alarm_date_time DATETIME NOT NULL, " +
                                        "entered_on DATETIME NOT NULL, " +
                                        "entered_by VARCHAR(64) NOT NULL, " +
                                        "message VARCHAR(255), " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX alarm_date_time " +
                                        "ON alarm_log_ack (alarm_date_time)");
                    dbConn.SqlExecute("CREATE TABLE alarm_log_ack_predefined (" +
                                         "id VARCHAR(64) NOT NULL, " +
                                         "message VARCHAR(255) NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE alarm_log_unacked (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "alarm_log_id INTEGER NOT NULL, " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE map (" +
                                         "id INTEGER IDENTITY NOT NULL, " +
                                         "owner_id INTEGER NOT NULL, " +
                                         "is_public BYTE NOT NULL, " +
                                         "name VARCHAR(32) NOT NULL, " +
                                         "map_type VARCHAR(32) NOT NULL, " +
                                         "background_file VARCHAR(255), " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");

                    dbConn.SqlExecute("CREATE TABLE map_item (" +
                                         "id VARCHAR(64) NOT NULL, " +
                                         "map_id INTEGER NOT NULL, " +
                                         "item_type VARCHAR(32) NOT NULL, " +
                                         "x DOUBLE NOT NULL, " +
                                         "y DOUBLE NOT NULL, " +
                                         "width DOUBLE NOT NULL, " +
                                         "height DOUBLE NOT NULL, " +
                                         "param1 VARCHAR(255), " +
                                         "param2 VARCHAR(255), " +
                                         "CONSTRAINT PrimaryKey PRIMARY KEY (id))");
                    dbConn.SqlExecute("CREATE INDEX map_id " +
                                        "ON map_item (map_id)");
                }

                dbConn.SqlExecute("ALTER TABLE data_set ADD aggregate_type VARCHAR(16)");
                dbConn.SqlExecute("ALTER TABLE sensor ADD flow_rate_units VARCHAR(8)");
                dbConn.SqlExecute("ALTER TABLE sensor ADD view_volume REAL");
            }

            if (iVersionWas < 502)
            {

                // Create tables required by database version 5.02.

                if (dbConn == m_dbMain)
                {
                    sqlFieldName = "db_auto_expire_enable";
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES (" + dbConn.Convert.StringToSql(sqlFieldName) + ", '0')");
                    sqlFieldName = "db_auto_expire_older_than";
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES (" + dbConn.Convert.StringToSql(sqlFieldName) + ", '62')");
                }
            }

            if (iVersionWas < 700)
            {
                if (dbConn == m_dbMain)
                {
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD trigger_type VARCHAR(32)");

                    dbConn.SqlExecute("CREATE TABLE data_status (" +
                                        "data_set_id INTEGER NOT NULL, " +
                                        "data_collection_type VARCHAR(64) NOT NULL, " +
                                        "port_sensor_id INTEGER NOT NULL, " +
                                        "CONSTRAINT PrimaryKey PRIMARY KEY (data_set_id))");
                    sqlFieldName = "alarm_ack_alerts_enable";
                    dbConn.SqlExecute("INSERT INTO property (name, val) VALUES (" + dbConn.Convert.StringToSql(sqlFieldName) + ", '1')");
                    
                    // Remove invalid map items.

                    int countRemoved = dbConn.SqlExecute("DELETE FROM map_item WHERE item_type = 'Instrument'");
                    // The message is only collected here; it is written to the log at the end,
                    // after the upgrade entry that is placed in front of it.
                    if (countRemoved > 0)
                    {
                        setMessageExtra.Add(Convert.ToString(Strings.LogDatabaseUpgradeRemovedInstrumentMapItems));
                    }
                }
            }


            if (iVersionWas < 703)
            {
                if (dbConn == m_dbMain)
                {
                    dbConn.SqlExecute("ALTER TABLE port_sensor ADD bufferDL_enable BYTE");
                    dbConn.SqlExecute("ALTER TABLE port_sensor ADD delete_buffer_enable BYTE");

                    dbConn.SqlExecute("ALTER TABLE location ADD valid_for_portables BYTE");
                }
            }

            if (iVersionWas < 704)
            {
                if (dbConn == m_dbMain)
                {
                    dbConn.SqlExecute(string.Format("INSERT INTO property (name, val) VALUES ('{0}', '{1}')",
                        "login_minimum_password_length", 6));
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD alarm_delay_X_count INTEGER NOT NULL");
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD alarm_delay_Y_totalcount INTEGER NOT NULL");
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD alarm_delay_include_alarms BYTE NOT NULL");
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD alarm_delay_include_warnings BYTE NOT NULL");
                    dbConn.SqlExecute("ALTER TABLE alarm_trigger ADD alarm_delay_include_faults BYTE NOT NULL");
                }
            }

            if( iVersionWas < 708) 
            {
                if( dbConn == m_dbMain )
                {
                    dbConn.SqlExecute("ALTER TABLE particle_std_report ADD operator VARCHAR(64)");
                    dbConn.SqlExecute("ALTER TABLE particle_std_report ADD test_date DATETIME");

                    // Existing reports get an empty operator and a test_date copied from
                    // static_end_time, so the new columns are filled for rows that predate them.
                    dbConn.SqlExecute("UPDATE particle_std_report " +
                                  "SET operator = '', test_date = static_end_time"
                                  );
                }
            }

            if (iVersionWas < 709)
            {
                if (dbConn == m_dbMain)
                {
                    dbConn.SqlExecute("ALTER TABLE port_ethernet ADD type VARCHAR(64)");
                    dbConn.SqlExecute("ALTER TABLE port_serial ADD type VARCHAR(64)");
                    // Every existing port row is tagged with the Modbus connection type matching
                    // its table, since the type column was only just added.
                    dbConn.SqlExecute("UPDATE port_ethernet " +
                                  "SET type = " + dbConn.Convert.StringToSql(ConnectionType.ModbusEthernet.ToString())
                                  );
                    dbConn.SqlExecute("UPDATE port_serial " +
                                 "SET type = " + dbConn.Convert.StringToSql(ConnectionType.ModbusSerial.ToString())
                                 );
                }
            }


            // The 800-and-later steps run only when isSqlite; AddNotificationColumns and
            // AddRoomTable run for any .db3 file below 800, with no main check.
            if (iVersionWas < 800 && isSqlite)
            {
                AddNotificationColumns(dbConn);
                AddRoomTable(dbConn);
            }

            if (iVersionWas < 803 && isSqlite)
            {
                if (dbConn == m_dbMain)
                {
                    // Replaces the two indexes that MigrateTable creates from indexStatements with
                    // a wider set; IF EXISTS and IF NOT EXISTS let this run on files that lack
                    // them or already have them.
                    dbConn.SqlExecute("DROP INDEX IF EXISTS 'alarm_log_dateTime_and_dataSetId_and_id'");
                    dbConn.SqlExecute("DROP INDEX IF EXISTS 'data_point_dateTime_and_dataSetId'");

                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'alarm_log__id_dateTime_dataSetId' ON 'alarm_log'('id', 'date_time', 'data_set_id')");
                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'alarm_log__dataSetId_dateTime_alarmStatus_alarmStatusLast_message' ON 'alarm_log'('data_set_id', 'date_time', 'alarm_status', 'alarm_status_last', 'message')");
                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'alarm_log_ack__alarmLogId_enteredOn' ON 'alarm_log_ack'('alarm_log_id', 'entered_on')");
                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'data_point__dataSetId_dateTime_val_status' ON 'data_point'('data_set_id', 'date_time', 'val', 'status')");
                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'data_point__dateTime_dataSetId' ON 'data_point'('date_time', 'data_set_id')");
                    dbConn.SqlExecute("CREATE INDEX IF NOT EXISTS 'data_set__locationId_dataType' ON 'data_set'('location_id', 'data_type')");
               }
            }
            if (iVersionWas < 805 && isSqlite)
            {
                if (dbConn == m_dbMain)
                {
                    // The sensor table is rebuilt in four steps: renamed to sensorold, recreated
                    // with exactly the nine listed columns, filled with INSERT ... SELECT, and the
                    // old table dropped. Columns of the old table outside those nine are not
                    // carried over, and the copy needs all nine to exist in the old table.
                    dbConn.SqlExecute("ALTER TABLE sensor RENAME TO sensorold");
                    dbConn.SqlExecute("CREATE TABLE IF NOT EXISTS sensor (id INTEGER, model TEXT, name TEXT, last_download DATETIME, flow_rate REAL, flow_rate_units TEXT, view_volume REAL, firmware_version TEXT, cal_due_date VARCHAR(25), CONSTRAINT PrimaryKey PRIMARY KEY(id))");
                    String copyStatement = "Insert Into sensor (id, model, name, last_download, flow_rate, flow_rate_units, view_volume, firmware_version, cal_due_date) Select id, model, name, last_download, flow_rate, flow_rate_units, view_volume, firmware_version, cal_due_date From sensorold";
                    dbConn.SqlExecute(copyStatement);
                    dbConn.SqlExecute("DROP TABLE IF EXISTS sensorold");
                }
            }
            #endregion Version 5 Upgrades


            // A version row is written only when the file is older than the application; a file
            // already at or above the target gets no row and no upgrade log entry.
            if (iVersionWas < iVersionIs)
            {

                // Update database properties.

                try
                {
                    // Update version info in dortatra table.

                    if (dbConn == m_dbMain)
                    {
                        // db_type is 1 for the main field and 2 for anything else, which includes
                        // connections opened through a local variable, such as CreateArchive's
                        // copy.
                        dbType = 1;
                    }
                    else
                    {
                        dbType = 2;
                    }
                    if (isSqlite)
                    {
                        // Upgrades add a new dortatra row rather than overwriting one. Readers
                        // of the version, such as the archive update in CreateArchive, take
                        // MAX(db_version).
                        dbConn.SqlExecute("INSERT INTO dortatra (db_version, db_type) VALUES (" + iVersionIs + ", " + dbType + ")");
                    }
                    else  {
                        // don't permit an increment past 709 - needed to support future db upgrades
                        String tmpVersionIs = "709";
                        // An Access file always gets 709 here, whatever the application version,
                        // so its stored version stays below the 800 thresholds. Any error while
                        // writing the row is logged and the upgrade still reports success.
                        dbConn.SqlExecute("INSERT INTO dortatra (db_version, db_type) VALUES (" + tmpVersionIs + ", " + dbType +")");
                    }
                }
                catch (Exception exp)
                {
                    DiagnosticServices.Log(exp);
                }


                // Log the upgrade in messages to log.

                sMessage = string.Format(Strings.LogDatabaseUpgraded, sPathFile, Deployment.DeploymentServices.CurrentApplicationVersionString(false));
                // Inserted at position 0 so the upgrade entry is written before the extra messages
                // collected by earlier steps.
                setMessageExtra.Insert(0, sMessage);
            }


            // Dump all log entries retrieved.

            foreach (string sItem in setMessageExtra)
            {
                sMessage = sItem;
                LogServices.Write(NonUserNames.System, LogEntryType.Modify, sMessage, false);
            }

            // Success.

            return true;
        }


        /// <summary>
        /// Runs during the version 1 upgrade of a main file. For each non-virtual data set it
        /// derives a companion type: an airborne particle count becomes a normalized count of the
        /// same particle size in ParticlesPerCubicFoot, SampleTime becomes SampleVolume in
        /// FeetCubed, and other types are skipped. A companion is created only when GetByParameters
        /// finds no data set with the same instrument, location, channel and new type.
        /// </summary>
        private static void UpgradeVirtualSetsTo_v2_0()
        {
            var dataSetsToAdd = new ArrayList();
            if (dataSetsToAdd == null)
                return;

            // Add new ones.

            DataSetServices.Init();
            // New data sets are gathered in a separate list and added only after this enumeration
            // of DataSetServices.Items has finished.
            foreach(var obj in DataSetServices.Items)
            {
                var configObj = (ConfigDataSet) obj;
                if (configObj != null && configObj.IsVirtual() == false)
                {
                    DataType newDataType;
                    Units newUnits;

                    // Get that concentration item.

                    if (configObj.DataType.IsParticleCount() && configObj.DataType.IsAirborneParticle())
                    {
                        newDataType = DataType.CreateAirborneNormalizedParticleCountType(
                            configObj.DataType.ToParticleSize());
                        newUnits = UnitTypes.ParticlesPerCubicFoot;
                    }
                    else if (configObj.DataType.Equals(DataTypes.SampleTime))
                    {
                        newDataType = DataTypes.SampleVolume;
                        newUnits = UnitTypes.FeetCubed;
                    }
                    else
                    {
                        continue;
                    }

                    // Ensure it does not already exist.

                    var mostLikelyCandidate = DataSetServices.Items.GetByParameters(configObj.InstrumentID,
                                                                configObj.LocationID,
                                                                configObj.Channel,
                                                                newDataType);
                    // Each new set copies the original's instrument, location and channel, with id
                    // -1 and the derived type and units.
                    if (mostLikelyCandidate == null) 
                    {
                        // Create a new one.

                        configObj = new ConfigDataSet(-1,
                                                   configObj.InstrumentID,
                                                   configObj.LocationID,
                                                   configObj.Channel,
                                                   newDataType,
                                                   newUnits,
                                                   true);

                        // Add it.

                        dataSetsToAdd.Add(configObj);
                    }
                }
            }

            foreach (var obj in dataSetsToAdd)
            {
                var configObj = (ConfigDataSet) obj;

                // Attempt to load it.

                var dataSet = new CurrentData(configObj);
                // Each collected set is wrapped in a CurrentData object and added to
                // DataSetServices.CurrentData rather than to Items.
                DataSetServices.CurrentData.Add(dataSet);
            }
        }
        #endregion


        #region Schema Validation and Upgrade Methods


        /// <summary>
        /// Read-only access to the shared handles; the private constructor keeps it from being
        /// instantiated.
        /// </summary>
        public class DB
        {
            private DB()
            {
            }

            /// <summary>
            /// Follows whichever database is current, the archive after a successful OpenArchive
            /// and main otherwise; it may be null before anything is opened, or refer to a closed
            /// connection.
            /// </summary>
            public static DatabaseConnection Data
            {
                get { return m_dbData; }
            }

            /// <summary>
            /// Always the main connection field, which may be null before the first open or closed
            /// after CloseMain or ResetLocationTableRows.
            /// </summary>
            public static DatabaseConnection Main
            {
                get { return m_dbMain; }
            }
        }
        #endregion
    }
}
