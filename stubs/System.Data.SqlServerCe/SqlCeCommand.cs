// Stands in for SqlCeCommand of SQL Server Compact 4.0 (System.Data.SqlServerCe), which does not run
// here: each statement goes to SQLite, with the few forms of the Compact dialect that SQLite writes
// otherwise put in SQLite's words (GETDATE() becomes CURRENT_TIMESTAMP; OFFSET ... FETCH paging
// becomes LIMIT ... OFFSET; a foreign key
// added to an existing table, which SQLite cannot do, becomes a delete trigger when it cascades and
// is left out otherwise).
using System;
using System.Data.Common;
using System.Data.SQLite;
using System.Text.RegularExpressions;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeCommand : DbCommand
    {
        private static readonly Regex OffsetFetch = new Regex(@"\s+OFFSET\s+(\S+)\s+ROWS?\s+FETCH\s+(?:NEXT|FIRST)\s+(\S+)\s+ROWS?\s+ONLY", RegexOptions.IgnoreCase);
        private static readonly Regex Top = new Regex(@"^(\s*select\s+(?:distinct\s+)?)top\s*(\(\s*\S+?\s*\)|\S+)\s+(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private static readonly Regex GetDate = new Regex(@"\bGETDATE\(\)", RegexOptions.IgnoreCase);
        private static readonly Regex AddForeignKey = new Regex(@"^\s*alter\s+table\s+(\S+)\s+add\s+constraint\s+(\S+)\s+foreign\s+key\s*\((.+?)\)\s*references\s+([^\s(]+)\s*(?:\((.+?)\))?\s*(on\s+delete\s+cascade)?\s*;?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private readonly SQLiteCommand inner = new SQLiteCommand();
        private readonly SqlCeParameterCollection parameters = new SqlCeParameterCollection();
        private SqlCeConnection connection;
        private SqlCeTransaction transaction;

        public SqlCeCommand()
        {
        }

        public SqlCeCommand(string commandText)
        {
            CommandText = commandText;
        }

        public override string CommandText { get; set; }

        public override int CommandTimeout
        {
            get { return inner.CommandTimeout; }
            set { inner.CommandTimeout = value; }
        }

        public override CommandType CommandType { get; set; } = CommandType.Text;

        public override bool DesignTimeVisible { get; set; }

        public override UpdateRowSource UpdatedRowSource { get; set; }

        protected override DbConnection DbConnection
        {
            get { return connection; }
            set { connection = (SqlCeConnection)value; }
        }

        protected override DbParameterCollection DbParameterCollection
        {
            get { return parameters; }
        }

        protected override DbTransaction DbTransaction
        {
            get { return transaction; }
            set { transaction = (SqlCeTransaction)value; }
        }

        public override void Cancel()
        {
            inner.Cancel();
        }

        /// <summary>
        /// Does nothing here; SQL Server Compact prepares a compiled form of the command on its
        /// connection.
        /// </summary>
        public override void Prepare()
        {
        }

        /// <summary>
        /// Translate can turn a statement into nothing, such as a foreign key without ON DELETE
        /// CASCADE added to an existing table; such a statement is not run here, so this gives 0
        /// and ExecuteScalar gives null, whereas SQL Server Compact runs it and adds the
        /// constraint.
        /// </summary>
        public override int ExecuteNonQuery()
        {
            return Bind() ? inner.ExecuteNonQuery() : 0;
        }

        public override object ExecuteScalar()
        {
            return Bind() ? inner.ExecuteScalar() : null;
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            Bind();
            return inner.ExecuteReader(behavior);
        }

        protected override DbParameter CreateDbParameter()
        {
            return new SqlCeParameter();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                inner.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Puts the statement and its parameters on the SQLite command; false when the statement
        /// has nothing to do in SQLite.
        /// </summary>
        private bool Bind()
        {
            inner.Connection = connection == null ? null : connection.Inner;
            inner.Transaction = transaction == null ? null : transaction.Inner;
            inner.CommandType = CommandType;
            inner.Parameters.Clear();
            foreach (SqlCeParameter parameter in parameters)
            {
                inner.Parameters.Add(new SQLiteParameter(parameter.ParameterName, parameter.DbType)
                {
                    Value = parameter.Value ?? DBNull.Value,
                    Direction = parameter.Direction,
                    Size = parameter.Size,
                });
            }

            string sql = Translate(CommandText ?? string.Empty);
            inner.CommandText = sql;
            return sql.Length > 0;
        }

        private string Translate(string sql)
        {
            sql = GetDate.Replace(sql, "CURRENT_TIMESTAMP");
            sql = OffsetFetch.Replace(sql, m => string.Format(" LIMIT {0} OFFSET {1}", m.Groups[2].Value, m.Groups[1].Value));

            // TOP n after SELECT or SELECT DISTINCT becomes a LIMIT at the end of the whole
            // statement: select top 5 * from t turns into select * from t LIMIT 5.
            Match top = Top.Match(sql);
            if (top.Success)
            {
                sql = string.Format("{0}{1} LIMIT {2}", top.Groups[1].Value, top.Groups[3].Value, top.Groups[2].Value);
            }

            Match foreignKey = AddForeignKey.Match(sql);
            if (foreignKey.Success)
            {
                if (!foreignKey.Groups[6].Success)
                {
                    // SQLite takes foreign keys only when the table is made; the Compact file did
                    // not enforce a plain one for this program's own writes either way.
                    return string.Empty;
                }

                string table = foreignKey.Groups[1].Value;
                string column = foreignKey.Groups[3].Value;
                string referenced = foreignKey.Groups[4].Value;
                string referencedColumn = foreignKey.Groups[5].Success ? foreignKey.Groups[5].Value : "[" + PrimaryKey(referenced) + "]";
                return string.Format("CREATE TRIGGER IF NOT EXISTS [{0}] AFTER DELETE ON {1} FOR EACH ROW BEGIN DELETE FROM {2} WHERE {3} = OLD.{4}; END",
                                     foreignKey.Groups[2].Value.Trim('[', ']', '"'), referenced, table, column, referencedColumn);
            }

            return sql;
        }

        private string PrimaryKey(string table)
        {
            using (var command = new SQLiteCommand(string.Format("PRAGMA table_info({0});", table), connection.Inner, transaction == null ? null : transaction.Inner))
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    if (Convert.ToInt32(reader["pk"]) > 0)
                    {
                        return Convert.ToString(reader["name"]);
                    }
                }
            }
            return "Id";
        }
    }
}
