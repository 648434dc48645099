using System.Collections.Generic;
using System.IO;
using Fensavex.Db;
using Fensavex.Db.SQLite;
using Xunit;

namespace Fensavex.Db.Tests
{
    public class SelectOrderTest
    {
        [Fact]
        public void SelectOrdersDescending()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Connector.DataSource = path;
            Connector.Password = "secret";
            try
            {
                using (var connector = new SQLiteConnector())
                using (var commander = connector.CreateCommander())
                {
                    commander.ExecuteNonQuery("create table T (Id integer);");
                    commander.ExecuteNonQuery("insert into T values (1), (3), (2);");
                    commander.Select("T", null, new[] { new OrderBy("Id", OrderByDirection.Descending) });
                    var ids = new List<long>();
                    while (commander.Read())
                    {
                        ids.Add((long)commander["Id"]);
                    }
                    Assert.Equal(new long[] { 3, 2, 1 }, ids);
                }
            }
            finally
            {
                Connector.CloseSingleConnection();
                File.Delete(path);
            }
        }
    }
}
