using Fensavex.Db.SQLite;
using Xunit;

namespace Fensavex.Db.Tests
{
    public class TransactionTest : DbTest
    {
        public TransactionTest()
        {
            using (var connector = new SQLiteConnector())
            {
                connector.CreateCommander().ExecuteNonQuery("create table T (Id integer primary key);");
            }
        }

        // Runs the writes on a new connector, disposes it, and counts the rows on the same single connection.
        private static long CountAfter(System.Action<Connector> write)
        {
            using (var connector = new SQLiteConnector())
            {
                write(connector);
            }
            using (var connector = new SQLiteConnector())
            {
                return connector.CreateCommander().Count("T");
            }
        }

        private static void Insert(Commander commander)
        {
            commander.Insert("T", new[] { new Parameter("Id", 1) });
        }

        [Fact]
        public void CommitsAndRollsBack()
        {
            Assert.Equal(1L, CountAfter(c => { var t = c.BeginTransaction(); Insert(c.CreateCommander(t)); t.Commit(); }));
            Assert.Equal(1L, CountAfter(c => { var t = c.BeginTransaction(); c.CreateCommander(t).Delete("T", null); t.Rollback(); }));
        }

        [Fact]
        public void DisposeCommitsAutoCommitCommandersAndDropsOpenTransactions()
        {
            Assert.Equal(0L, CountAfter(c => { var t = c.BeginTransaction(); Insert(c.CreateCommander(t)); }));
            Assert.Equal(0L, CountAfter(c => { var m = c.CreateCommander(true); m.AutoCommit = false; Insert(m); }));
            Assert.Equal(1L, CountAfter(c => Insert(c.CreateCommander(true))));
        }
    }
}
