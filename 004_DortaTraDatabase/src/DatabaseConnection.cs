/*
 * Defines the contract each database backend implements: opening and closing a file, running
 * single statements, batches and selects, probing tables and columns, and reporting version,
 * archive status and capabilities. The capability flags default to a 2 GB limit with no archive or
 * compact support, and a backend overrides the ones it differs on. IsValid is the one concrete
 * check, built on HasTable.
 */
using DortaTra.Database.Databases;
using System.Data;

namespace DortaTra.Database
{
    public abstract class DatabaseConnection
    {
        public abstract bool Compact( string dbPassword);
        public abstract bool Close();
        public abstract TypeConverter Convert { get; }
        public abstract bool DidLastQueryFail { get; set; }
        public abstract bool HasColumn(string sTable, string sColumn);
        public abstract bool HasTable(string tableName);
        public abstract bool IsArchive();
        public abstract bool IsClosed();
        public abstract bool IsOpen();
        /// <summary>
        /// A database is valid only if it has the dortatra table, which holds its version and
        /// type rows.
        /// </summary>
        public bool IsValid()
        {

            return HasTable("dortatra");
        }
        public abstract string LastPathFileName { get; }
        public abstract bool Open(string sPathFile, string sPassword);
        public abstract string PathFileName { get; }
        public abstract short Version { get; }
        public virtual bool Has2GBLimit { get => true; }
        public virtual bool SupportsArchive { get => false; }
        public virtual bool SupportsCompact { get => false;} 
        public abstract string DatabaseVersion { get; }
        public abstract int SqlExecute(string sSqlStatement);
        /// <summary>
        /// Runs several statements in one call; the batch writer treats a positive result as
        /// success and clears its buffer.
        /// </summary>
        public abstract int SqlExecutes(string[] sSqlStatements);
        public abstract IDataReader SqlSelect(string sSqlStatement);
    }
}
