/*
 * Checks which rows written through SQLiteConnector transactions and commanders survive, counting
 * T with CountAfter once the writing connector is disposed; each test starts from an empty T in
 * its own file.
 */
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

        private static void Insert(Commander commander)
        {
            commander.Insert("T", new[] { new Parameter("Id", 1) });
        }

        [Fact]
        public void CommitsAndRollsBack()
        {
            Assert.Equal(1L, CountAfter("T", c => { var t = c.BeginTransaction(); Insert(c.CreateCommander(t)); t.Commit(); }));
            // Deleting the committed row inside a transaction that is then rolled back leaves the
            // count at 1.
            Assert.Equal(1L, CountAfter("T", c => { var t = c.BeginTransaction(); c.CreateCommander(t).Delete("T", null); t.Rollback(); }));
        }

        [Fact]
        public void DisposeCommitsAutoCommitCommandersAndDropsOpenTransactions()
        {
            // An unfinished transaction, or a commander whose AutoCommit was switched off, writes
            // nothing on dispose, while an auto-commit commander commits.
            Assert.Equal(0L, CountAfter("T", c => { var t = c.BeginTransaction(); Insert(c.CreateCommander(t)); }));
            Assert.Equal(0L, CountAfter("T", c => { var m = c.CreateCommander(true); m.AutoCommit = false; Insert(m); }));
            Assert.Equal(1L, CountAfter("T", c => Insert(c.CreateCommander(true))));
        }

        [Fact]
        public void DisposeAfterTheTransactionEndedByHand()
        {
            Assert.Equal(0L, CountAfter("T", c => { var m = c.CreateCommander(true); Insert(m); m.Transaction.Rollback(); m.Dispose(); }));
            // Once its transaction is committed by hand, the commander's row stays, and a second
            // auto-commit commander adds row 2.
            Assert.Equal(2L, CountAfter("T", c => { var m = c.CreateCommander(true); Insert(m); m.Transaction.Commit(); c.CreateCommander(true).Insert("T", new[] { new Parameter("Id", 2) }); }));
            Assert.Equal(2L, CountAfter("T", c => { var t = c.BeginTransaction(); var m = c.CreateCommander(t); m.Delete("T", null); m.Dispose(); t.Rollback(); }));
        }
    }
}
