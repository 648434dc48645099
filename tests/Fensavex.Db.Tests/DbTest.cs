using System;
using System.Data.SQLite;
using System.IO;

namespace Fensavex.Db.Tests
{
    // Connector.DataSource, Password and the single connection are static: xunit.runner.json
    // runs the test classes of this assembly one after another.
    public abstract class DbTest : IDisposable
    {
        protected readonly string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        protected DbTest()
        {
            Connector.DataSource = path;
            Connector.Password = "secret";
        }

        public void Dispose()
        {
            Connector.CloseSingleConnection();
            SQLiteConnection.ClearAllPools();
            File.Delete(path);
        }
    }
}
