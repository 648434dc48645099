using System;
using System.Data.Common;
using System.Data.SQLite;

namespace Fensavex.Db.SQLite
{
    /// <summary>
    /// Database Connector class for SQLite.
    /// </summary>
    public class SQLiteConnector : Connector
    {
        /// <summary>
        /// Create a new instance.
        /// </summary>
        public SQLiteConnector()
        {
        }

        /// <summary>
        /// Creates a database connection.
        /// </summary>
        /// <returns>A database connection.</returns>
        protected override DbConnection CreateConnection()
        {
            var connectionstring =
                SQLiteConnector.GetConnectionString(Connector.DataSource, Connector.Password);
            return new SQLiteConnection(connectionstring);
        }

        /// <summary>
        /// Returns SQLite connection string.
        /// </summary>
        /// <param name="dataSource">Data source path.</param>
        /// <param name="password">Password.</param>
        /// <returns>Connection string.</returns>
        private static string GetConnectionString(string dataSource, string password)
        {
            var sb = new SQLiteConnectionStringBuilder()
            {
                DataSource = dataSource,
                Version = 3,
                PageSize = 4096,
                CacheSize = 10000,
                SyncMode = SynchronizationModes.Full,
                JournalMode = SQLiteJournalModeEnum.Truncate,
                Pooling = true,
                LegacyFormat = false,
                DefaultTimeout = Connector.CommandTimeout,
                Password = password,
                ReadOnly = false,
            };

            return sb.ToString();
        }

        /// <summary>
        /// Checks the validity of the database.
        /// </summary>
        /// <param name="dataSource">Data source path.</param>
        /// <param name="password">Password.</param>
        /// <returns>The user_version of the database, or -1 if the data source can't be opened as a database with this password.</returns>
        public static long CheckDataBase(string dataSource, string password)
        {
            try
            {
                var connectionstring = SQLiteConnector.GetConnectionString(dataSource, password);
                using (var conn = new SQLiteConnection(connectionstring))
                {
                    conn.Open();
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "PRAGMA user_version;";
                        return (long)cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                ex.ToString();
            }

            return -1;
        }

        /// <summary>
        /// Creates a command object.
        /// </summary>
        /// <param name="transaction">The information of the transaction.</param>
        /// <returns>An object of command class.</returns>
        public override Commander CreateCommander(Transaction transaction)
        {
            return new SQLiteCommander(this, transaction);
        }

        /// <summary>
        /// Creates a command object.
        /// </summary>
        /// <param name="setNewTransaction">True If you want to set new transaction, False otherwise.</param>
        /// <returns>An object of command class.</returns>
        public override Commander CreateCommander(bool setNewTransaction)
        {
            return new SQLiteCommander(this, setNewTransaction);
        }

        /// <summary>
        /// Compact database. This operation may take time depends on data size.
        /// </summary>
        public override void CompactDataBase()
        {
            base.CompactDataBase();
            using (var command = this.Connection.CreateCommand())
            {
                command.CommandText = "vacuum;";
                command.ExecuteNonQuery();
            }
        }
    }
}
