/*
 * Exercises Commander against a SQLite table T that each test instance builds anew, because the
 * DbTest base constructor points Connector at a fresh temporary file before this constructor runs.
 * The four seeded rows are Id 1 to 4 with names a, b, bc and c, dates on the first of January to
 * April 2020, and X values null, 5, null, 7. Most tests pass Parameter lists to Select, Count,
 * Update, Replace or Delete. They then read the matched rows back through Ids or ReadIds as a
 * comma-joined string of Id values, so an expected "2,3" names the rows in cursor order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Fensavex.Db.SQLite;
using Xunit;

namespace Fensavex.Db.Tests
{
    public class CommanderTest : DbTest
    {
        private readonly SQLiteConnector connector = new SQLiteConnector();
        private readonly Commander commander;

        public CommanderTest()
        {
            commander = connector.CreateCommander();
            commander.ExecuteNonQuery("create table T (Id integer primary key, Name varchar, Date datetime, X int);");
            var names = new[] { "a", "b", "bc", "c" };
            var xs = new object[] { null, 5, null, 7 };
            for (int i = 0; i < 4; i++)
            {
                commander.Insert("T", new ParameterCollection(new Parameter("Id", i + 1L), new Parameter("Name", names[i]),
                    new Parameter("Date", new DateTime(2020, i + 1, 1)), new Parameter("X", xs[i])));
            }
        }

        private string Ids(IEnumerable<Parameter> wheres, IEnumerable<OrderBy> orders = null, int limit = -1, int offset = -1)
        {
            // Without an explicit order the rows come back sorted by Id, so the expected strings
            // do not depend on storage order.
            commander.Select("T", wheres, orders ?? new[] { new OrderBy("Id") }, limit, offset);
            return ReadIds();
        }

        private string ReadIds()
        {
            var ids = new List<object>();
            while (commander.Read())
            {
                ids.Add(commander["Id"]);
            }
            return string.Join(",", ids);
        }

        [Fact]
        public void RunsSqlWithParameters()
        {
            commander.ExecuteNonQuery("update T set Name = ? where Id = ?;", new[] { new Parameter("z"), new Parameter(1L) });
            Assert.Equal("z", commander.ExecuteScalar("select Name from T where Id = ?;", new[] { new Parameter(1L) }));
            Assert.Equal("none", commander.ExecuteScalar("select Name from T where Id = 9;", (object)"none"));
            commander.ExecuteReader("select Id, Name, X from T where Id = ?;", new[] { new Parameter(1L) });
            Assert.True(commander.Read());
            Assert.Equal(new[] { "Id", "Name", "X" }, commander.GetFields());
            Assert.Equal(new object[] { 1L, "z", null }, commander.GetValues());
            // Row 1 has a null X, so both the lookup by name and the lookup by index return the
            // fallback -1 instead of null.
            Assert.Equal(-1, commander["X", -1]);
            Assert.Equal(-1, commander[2, -1]);
            Assert.False(commander.Read());
            connector.CompactDataBase();
        }

        [Fact]
        public void CheckDataBaseGivesTheUserVersionOrMinusOne()
        {
            commander.ExecuteNonQuery("PRAGMA user_version = 3;");
            Assert.Equal(3L, SQLiteConnector.CheckDataBase(Connector.DataSource, "secret"));
            Assert.Equal(-1L, SQLiteConnector.CheckDataBase(Connector.DataSource, "wrong"));
            var text = Path.GetTempFileName();
            File.WriteAllText(text, "not a database");
            Assert.Equal(-1L, SQLiteConnector.CheckDataBase(text, "secret"));
            File.Delete(text);
        }

        /// <summary>
        /// Each name carries its column and operator. Arrays feed IN and BETWEEN, and null goes
        /// with IS NULL or with a whole expression. A bare column such as "Name" compares for
        /// equality.
        /// </summary>
        public static IEnumerable<object[]> Conditions => new[]
        {
            new object[] { "Name LIKE", "b%", "2,3" },
            new object[] { "Name NOT LIKE", "b%", "1,4" },
            new object[] { "Id IN", new object[] { 1, 3 }, "1,3" },
            new object[] { "Id NOT IN", new object[] { 1, 3 }, "2,4" },
            new object[] { "Date BETWEEN", new object[] { new DateTime(2020, 2, 1), new DateTime(2020, 3, 1) }, "2,3" },
            new object[] { "Id NOT BETWEEN", new object[] { 2, 3 }, "1,4" },
            new object[] { "X IS NULL", null, "1,3" },
            new object[] { "X IS NOT NULL", null, "2,4" },
            new object[] { "Id <", 2, "1" },
            new object[] { "Id <=", 2, "1,2" },
            new object[] { "Id >", 3, "4" },
            new object[] { "Id >=", 3, "3,4" },
            new object[] { "Id <>", 2, "1,3,4" },
            new object[] { "Id =", 2, "2" },
            new object[] { "Name", "c", "4" },
            new object[] { "Id = 1 OR Id = 4", null, "1,4" },
        };

        [Theory, MemberData(nameof(Conditions))]
        public void SelectsByCondition(string name, object value, string ids)
        {
            Assert.Equal(ids, Ids(new[] { new Parameter(name, value) }));
        }

        [Fact]
        public void JoinsConditionsWithBracketsAndOr()
        {
            // The names carry the bracket and the OR, giving X IS NULL AND (Name = a OR Name = b).
            // Of the null-X rows 1 and 3, only row 1 matches; without the brackets row 2 would
            // also match through the OR.
            Assert.Equal("1", Ids(new[] { new Parameter("X IS NULL", null), new Parameter("(Name", "a"), new Parameter("OR Name)", "b") }));
        }

        [Fact]
        public void SelectsOrderedWithLimitAndOffset()
        {
            var orders = new OrderByCollection();
            // X values 7, 5, null, null sort descending as rows 4 and 2, then the null rows 1 and
            // 3 ordered by Id. SQLite puts nulls last when sorting descending.
            orders["X"] = OrderByDirection.Descending;
            orders.Append("Id");
            Assert.Equal("4,2,1,3", Ids(null, orders));
            Assert.Equal("2,1", Ids(null, orders, 2, 1));
        }

        [Fact]
        public void SkipsOffsetWithoutLimit()
        {
            // A limit of 0 is expected not to cap the rows while the offset still applies:
            // skipping 3 of the four rows leaves 4.
            Assert.Equal("4", Ids(null, null, 0, 3));
            commander.Select("T", null, "Id", 0, 2);
            Assert.Equal("3,4", ReadIds());
        }

        [Fact]
        public void BindsOnlyItsOwnValuesAfterAFailedStatement()
        {
            // Nmae is not a column of T, so this statement fails; the next select must still bind
            // only its own b% value and find rows 2 and 3.
            Assert.ThrowsAny<Exception>(() => commander.Select("T", new[] { new Parameter("Nmae LIKE", "a%") }));
            Assert.Equal("2,3", Ids(new[] { new Parameter("Name LIKE", "b%") }));
            // Id 1 already exists, so the insert fails on the primary key, and the following
            // delete must still remove exactly the one row named c.
            Assert.ThrowsAny<Exception>(() => commander.Insert("T", new[] { new Parameter("Id", 1), new Parameter("Name", "x") }));
            Assert.Equal(1, commander.Delete("T", new[] { new Parameter("Name =", "c") }));
        }

        [Fact]
        public void SelectsAndCountsByText()
        {
            commander.Select("T", "where Name like 'b%'", "order by Id desc", -1, -1);
            Assert.Equal("3,2", ReadIds());
            commander.Select("T", "Id > 1", "Id desc", 1, 1);
            Assert.Equal("3", ReadIds());
            commander.Select("T", "Id > 2", "order by Id desc", -1, -1);
            Assert.Equal("4,3", ReadIds());
            Assert.Equal(2L, commander.Count("T", "X is null"));
        }

        [Fact]
        public void CountsAndWrites()
        {
            var wheres = new ParameterCollection();
            wheres["Id >"] = 1;
            Assert.Equal(1, wheres["Id >"]);
            Assert.Contains(new Parameter("Id >", 1), wheres);
            Assert.Equal(3L, commander.Count("T", wheres));
            Assert.Equal(4L, commander.Count("T"));
            Assert.Equal(2, commander.Update("T", new[] { new Parameter("X", 9) }, new[] { new Parameter("Name LIKE", "b%") }));
            Assert.Equal("2,3", Ids(new[] { new Parameter("X", 9) }));
            Assert.True(commander.Exists("T", new[] { new Parameter("Id", 4) }));
            // Replace updates row 4 because it exists, then inserts row 5 because no row has Id 5;
            // each call reports one affected row.
            Assert.Equal(1, commander.Replace("T", new[] { new Parameter("Name", "d") }, new[] { new Parameter("Id", 4) }));
            Assert.Equal(1, commander.Replace("T", new[] { new Parameter("Id", 5), new Parameter("Name", "d") }, new[] { new Parameter("Id", 5) }));
            Assert.Equal("4,5", Ids(new[] { new Parameter("Name", "d") }));
            Assert.Equal(2, commander.Delete("T", new[] { new Parameter("Name", "d") }));
            Assert.False(commander.Exists("T", new[] { new Parameter("Name", "d") }));
        }
    }
}
