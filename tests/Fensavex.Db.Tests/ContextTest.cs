/*
 * Drives the LINQ to SQL based DbContext over an Item table, which the constructor creates in each
 * test's fresh database; the Table and Column attributes map Item to that table. Tests queue
 * inserts and deletes, then end them through SubmitChanges, Commit, Rollback or disposal. They
 * check the resulting rows through a second context, a Commander or CountAfter. The BeforeInsert,
 * BeforeUpdate and BeforeDelete hook lists are static and shared by every context, so the test
 * that fills them empties them again in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Data.Linq.Mapping;
using System.Linq;
using Fensavex.Db.SQLite;
using Xunit;

namespace Fensavex.Db.Tests
{
    [Table]
    public class Item
    {
        [Column(IsPrimaryKey = true)]
        public long Id { get; set; }

        [Column]
        public string Name { get; set; }

        [Column]
        public string Note { get; set; }
    }

    public class ContextTest : DbTest
    {
        private readonly SQLiteConnector connector = new SQLiteConnector();

        public ContextTest()
        {
            connector.CreateCommander().ExecuteNonQuery("create table Item (Id integer primary key, Name varchar, Note varchar);");
        }

        [Fact]
        public void WritesAndReadsThroughContext()
        {
            // The three queued inserts are never submitted here, yet the next context reads them,
            // so disposing a context created with true is expected to write pending changes.
            using (var context = connector.CreateContext(true))
            {
                context.InsertOnSubmit(new Item { Id = 1, Name = "a" });
                context.InsertAllOnSubmit(new[] { new Item { Id = 2, Name = "b" }, new Item { Id = 3, Name = "b" } });
                Assert.Equal(3, context.GetChangeSet().Inserts.Count);
            }
            using (var context = connector.CreateContext())
            {
                var items = context.GetTable<Item>();
                Assert.Equal("a", items.Where(i => i.Id == 1).Once().Name);
                Assert.Null(items.Where(i => i.Id == 9).OnceOrDefault());
                Assert.Equal(new long[] { 2, 3 }, items.Where(i => i.Name == "b").OrderBy(i => i.Id).Limit(5).Select(i => i.Id));
                Assert.Contains("FROM [Item]", context.GetCommandText(items.Where(i => i.Id == 1)));
                var item = context.Find(new Item { Id = 2 });
                // Row 2 changes behind the context through a separate commander, so Refresh has to
                // reload the tracked item for its Name to become z.
                connector.CreateCommander().Update("Item", new[] { new Parameter("Name", "z") }, new[] { new Parameter("Id", 2) });
                context.Refresh<Item>();
                Assert.Equal("z", item.Name);
                context.DeleteOnSubmit(item);
                context.SubmitChanges();
                Assert.Equal(new long[] { 1, 3 }, items.Select(i => i.Id));
            }
        }

        [Fact]
        public void CommitsAndRollsBack()
        {
            // All three writes go to the same file, so counts build up. A submitted insert that is
            // rolled back leaves 0, and Commit without SubmitChanges still writes row 1. A context
            // created with true and never disposed by hand adds row 2 by the time CountAfter
            // disposes its connector.
            Assert.Equal(0L, CountAfter("Item", c => { var x = c.CreateContext(c.BeginTransaction()); x.InsertOnSubmit(new Item { Id = 1 }); x.SubmitChanges(); x.Rollback(); }));
            Assert.Equal(1L, CountAfter("Item", c => { var x = c.CreateContext(c.BeginTransaction()); x.InsertOnSubmit(new Item { Id = 1 }); x.Commit(); }));
            Assert.Equal(2L, CountAfter("Item", c => c.CreateContext(true).InsertOnSubmit(new Item { Id = 2 })));
        }

        [Fact]
        public void DisposeAfterRollbackWritesNothing()
        {
            // Rollback discards the queued insert, so the later Dispose has nothing left to write.
            Assert.Equal(0L, CountAfter("Item", c => { var x = c.CreateContext(true); x.InsertOnSubmit(new Item { Id = 1 }); x.Rollback(); x.Dispose(); }));
        }

        [Fact]
        public void CallsHooksBeforeWrites()
        {
            var deleted = new List<object>();
            Action<DbContext, object> insert = (d, e) => ((Item)e).Note = "inserted";
            Action<DbContext, object> update = (d, e) => ((Item)e).Note = "updated";
            Action<DbContext, object> delete = (d, e) => deleted.Add(e);
            DbContext.BeforeInsert.Add(insert);
            DbContext.BeforeUpdate.Add(update);
            DbContext.BeforeDelete.Add(delete);
            try
            {
                var context = connector.CreateContext();
                var item = new Item { Id = 1, Name = "a" };
                context.InsertOnSubmit(item);
                context.SubmitChanges();
                // The insert hook ran before the row was written, so the stored Note is its value
                // rather than null.
                Assert.Equal("inserted", connector.CreateCommander().ExecuteScalar("select Note from Item;"));
                item.Name = "b";
                context.SubmitChanges();
                Assert.Equal("updated", connector.CreateCommander().ExecuteScalar("select Note from Item;"));
                context.DeleteOnSubmit(item);
                context.SubmitChanges();
                // The delete hook receives the tracked entity itself, not a copy.
                Assert.Equal(new object[] { item }, deleted);
            }
            finally
            {
                // The hook lists are static, so leaving these in place would alter writes in every
                // later test.
                DbContext.BeforeInsert.Remove(insert);
                DbContext.BeforeUpdate.Remove(update);
                DbContext.BeforeDelete.Remove(delete);
            }
        }
    }
}
