/*
 * Keeps a list of opened database connections of one provider type, each entry either free or
 * busy. Callers borrow a connection, use it and hand it back instead of opening one per query. An
 * entry is free when it is marked available or when the reader it was lent for has since closed.
 * Borrowing takes the first free entry in list order and opens a new connection from the stored
 * string only when none is free. Entries leave the list only through Clear, which closes them all.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;

namespace DortaTra.Database.Database
{
    public class DatabaseConnectionPool<TDbConnection> where TDbConnection : DbConnection, new()
    {
        /// <summary>
        /// Every connection created since the last Clear, busy or free; Count reports its size.
        /// </summary>
        private List<DatabaseConnectionPoolItem> m_list;

        private string m_sConnectionString;

        public DatabaseConnectionPool()
        {
            m_list = new List<DatabaseConnectionPoolItem>();
            m_sConnectionString = string.Empty;
        }

        /// <summary>
        /// IsAvailable and DataReader together give an entry's state: available, busy, or busy
        /// until DataReader closes.
        /// </summary>
        private class DatabaseConnectionPoolItem
        {
            public TDbConnection DatabaseConnection;
            public IDataReader DataReader;
            public bool IsAvailable;

            public DatabaseConnectionPoolItem()
            {
                DatabaseConnection = null;
                DataReader = null;

                IsAvailable = false;
            }
        }

        public string ConnectionString
        {
            get
            {
                return m_sConnectionString;
            }

            set
            {
                // Null is stored as empty. A new string affects only connections created
                // afterwards.
                if (value == null)
                    value = string.Empty;

                m_sConnectionString = value;
            }
        }

        public void CreateConnection()
        {
            DatabaseConnectionPoolItem dbConnection = null;

            try
            {
                // For OleDbConnection only: if the current directory no longer exists, the
                // process-wide current directory is switched to the user's Personal folder before
                // opening.
                if (typeof(TDbConnection).Equals(typeof(System.Data.OleDb.OleDbConnection)) &&
                    (!Directory.Exists(Environment.CurrentDirectory)))
                {
                    Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                }

                dbConnection = new DatabaseConnectionPoolItem();

                dbConnection.DatabaseConnection = new TDbConnection();
                dbConnection.DatabaseConnection.ConnectionString = m_sConnectionString;
                dbConnection.DatabaseConnection.Open();

                dbConnection.DataReader = null;
                dbConnection.IsAvailable = true;

                m_list.Add(dbConnection);
            }
            catch
            {
                // A connection that fails to open is disposed and the exception rethrown, so no
                // entry is added.
                if ((dbConnection != null) && (dbConnection.DatabaseConnection != null))
                    dbConnection.DatabaseConnection.Dispose();

                throw;
            }
        }

        public bool HasAvailableConnection()
        {
            DatabaseConnectionPoolItem dbConnection;

            foreach (DatabaseConnectionPoolItem t in m_list)
            {
                dbConnection = t;

                // Find an available connection.
                if (dbConnection.IsAvailable)
                    return true;

                // Also check to see if we have a closed reader with a connection.
                if ((dbConnection.DataReader != null) && (dbConnection.DataReader.IsClosed))
                    return true;
            }

            return false;
        }

        public TDbConnection FetchAvailableConnection()
        {
            DatabaseConnectionPoolItem dbConnection;

            // Find an available connection
            foreach (DatabaseConnectionPoolItem t in m_list)
            {
                dbConnection = t;

                if (dbConnection.IsAvailable)
                {
                    dbConnection.IsAvailable = false;
                    return dbConnection.DatabaseConnection;
                }

                if ((dbConnection.DataReader != null) && (dbConnection.DataReader.IsClosed))
                {
                    // Reopens the connection if it was closed while lent out, then detaches the
                    // reader so the entry is plainly busy again.
                    if (dbConnection.DatabaseConnection.State == ConnectionState.Closed)
                        dbConnection.DatabaseConnection.Open();

                    dbConnection.DataReader = null;
                    dbConnection.IsAvailable = false;
                    return dbConnection.DatabaseConnection;
                }
            }

            // Create a new connection since we don't have one.
            try
            {
                // CreateConnection appends to the list, so the last entry is the new one. A
                // creation failure is logged and null is returned, which callers must check for.
                CreateConnection();

                // Return the last one that was added since it is likely to be used first and frequently.
                dbConnection = m_list[m_list.Count - 1];
                dbConnection.IsAvailable = false;
                return dbConnection.DatabaseConnection;
            }
            catch (Exception objEx)
            {
                Logging.DiagnosticServices.Log(objEx);
            }

            return null;
        }

        /// <summary>
        /// Matches by reference; a connection that is not in the list is ignored.
        /// </summary>
        public void ReturnConnection(TDbConnection connection)
        {
            DatabaseConnectionPoolItem dbConnection; ;

            foreach (DatabaseConnectionPoolItem t in m_list)
            {
                dbConnection = t;

                if (dbConnection.DatabaseConnection == connection)
                {
                    dbConnection.IsAvailable = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Leaves IsAvailable false. The entry becomes reusable only when a later scan finds this
        /// reader closed.
        /// </summary>
        public void ReturnConnectionAfterReaderCloses(TDbConnection connection, IDataReader reader)
        {
            DatabaseConnectionPoolItem dbConnection;

            foreach (DatabaseConnectionPoolItem t in m_list)
            {
                dbConnection = t;

                if (dbConnection.DatabaseConnection == connection)
                {
                    dbConnection.DataReader = reader;
                    return;
                }
            }
        }

        /// <summary>
        /// An error closing one connection is logged and the rest are still closed. The list is
        /// emptied regardless.
        /// </summary>
        public void Clear()
        {
            DatabaseConnectionPoolItem dbConnection;

            foreach (DatabaseConnectionPoolItem t in m_list)
            {
                dbConnection = t;

                // Close and dispose of the database connection.
                try
                {
                    dbConnection.DatabaseConnection.Close();
                    dbConnection.DatabaseConnection.Dispose();
                }
                catch (Exception objEx)
                {
                    Logging.DiagnosticServices.Log(objEx);
                }
            }

            m_list.Clear();
        }

        public int Count
        {
            get
            {
                return m_list.Count;
            }
        }
    }
}
