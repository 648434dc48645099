using System;
using System.Data.SQLite;
using System.IO;
using Fensavex.Db.SQLite;

namespace Fensavex.Db.Tests
{
    // Connector.DataSource, Password and the single connection are static: xunit.runner.json
    // runs the test classes of this assembly one after another.
    public abstract class DbTest : IDisposable
    {
        private readonly string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        protected DbTest()
        {
            Connector.DataSource = path;
            Connector.Password = "secret";
        }

        // Runs the writes on a new connector, disposes it, and counts the rows on the same single connection.
        protected static long CountAfter(string table, Action<Connector> write)
        {
            using (var connector = new SQLiteConnector())
            {
                write(connector);
            }
            using (var connector = new SQLiteConnector())
            {
                return connector.CreateCommander().Count(table);
            }
        }

        public void Dispose()
        {
            Connector.CloseSingleConnection();
            SQLiteConnection.ClearAllPools();
            File.Delete(path);
        }
    }
}
