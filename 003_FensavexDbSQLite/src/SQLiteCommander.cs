using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using System.Linq;

namespace Fensavex.Db.SQLite
{
    /// <summary>
    /// Command class for SQLite.
    /// </summary>
    public class SQLiteCommander : Commander
    {
        /// <summary>
        /// Create a new instance.
        /// </summary>
        /// <param name="connector">The database connector.</param>
        public SQLiteCommander(Connector connector)
            : base(connector)
        {
        }

        /// <summary>
        /// Create a new instance.
        /// </summary>
        /// <param name="connector">The database connector.</param>
        /// <param name="setNewTransaction">True If you want to set new transaction, False otherwise.</param>
        public SQLiteCommander(Connector connector, bool setNewTransaction)
            : base(connector, setNewTransaction)
        {
        }

        /// <summary>
        /// Create a new instance.
        /// </summary>
        /// <param name="connector">The database connector.</param>
        /// <param name="transaction">The transaction infomration.</param>
        public SQLiteCommander(Connector connector, Transaction transaction)
            : base(connector, transaction)
        {
        }

        /// <summary>
        /// Create a new database parameter object.
        /// </summary>
        /// <param name="param">The parameter information.</param>
        /// <returns>The database parameter.</returns>
        protected override DbParameter CreateDbParameter(Parameter param)
        {
            return CreateDbParameter(param.Value, param.DbType);
        }

        /// <summary>
        /// Create database command text string.
        /// </summary>
        /// <param name="field">Target fields.</param>
        /// <param name="table">Target table.</param>
        /// <param name="where">Conditions.</param>
        /// <param name="order">Sorting.</param>
        /// <param name="limit">Max record count to retrieve.</param>
        /// <param name="offset">Offset record count.</param>
        /// <returns>Command text string.</returns>
        protected override string CreateCommandText(string field, string table, string where, string order, int limit, int offset)
        {
            var text = string.Format("select {0} from {1}", field, table);
            if ((string.IsNullOrWhiteSpace(where) == false) &&
                (where.ToLower().Trim().StartsWith("where") == false))
            {
                text += " where ";
            }
            text = text + " " + where ?? string.Empty;

            if ((string.IsNullOrWhiteSpace(order) == false) &&
                (order.ToLower().Trim().StartsWith("order by") == false))
            {
                text += " order by ";
            }

            text = text + " " + order ?? string.Empty;
            if (0 < limit)
            {
                text += " limit " + limit;
            }

            if (0 < offset)
            {
                text += (0 < limit ? string.Empty : " limit -1") + " offset " + offset;
            }

            return text;
        }

        /// <summary>
        /// Select.
        /// </summary>
        /// <param name="tableName">Target table name.</param>
        /// <param name="wheres">Conditions.</param>
        /// <param name="orderbys">Sorting.</param>
        /// <param name="limit">Max record count to retrieve.</param>
        /// <param name="offset">Offset record count.</param>
        public override void Select(string tableName, IEnumerable<Fensavex.Db.Parameter> wheres, IEnumerable<OrderBy> orderbys, int limit, int offset)
        {
            // now, build sql
            var where = this.CreateWhereString(wheres);
            var sortOrders = new string[0];
            if (orderbys != null)
            {
                sortOrders = orderbys.Select(ob => this.CreateSortOrders(ob))
                                      .ToArray();
            }

            this.ExecuteReader(this.CreateCommandText("*", tableName, where, string.Join(", ", sortOrders), limit, offset));
            this.ReleaseParameters();
        }

        /// <summary>
        /// Select.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="wheres">Conditions as SQL text.</param>
        /// <param name="orderbys">Sorting as SQL text.</param>
        /// <param name="limit">Max record count to retrieve.</param>
        /// <param name="offset">Offset record count.</param>
        public override void Select(string table, string wheres, string orderbys, int limit, int offset)
        {
            this.ExecuteReader(this.CreateCommandText("*", table, wheres, orderbys, limit, offset));
        }

        /// <summary>
        /// Count the records.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="wheres">Conditions.</param>
        /// <returns>The record count.</returns>
        public override long Count(string table, IEnumerable<Fensavex.Db.Parameter> wheres)
        {
            return Convert.ToInt64(this.ExecuteScalar("select count(*) from " + table + this.CreateWhereString(wheres)));
        }

        /// <summary>
        /// Count the records.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="whereString">Conditions as SQL text.</param>
        /// <returns>The record count.</returns>
        public override long Count(string table, string whereString)
        {
            return Convert.ToInt64(this.ExecuteScalar(this.CreateCommandText("count(*)", table, whereString, null)));
        }

        /// <summary>
        /// Insert a record.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="values">Field names and values.</param>
        /// <returns>The count of inserted records.</returns>
        public override int Insert(string table, IEnumerable<Fensavex.Db.Parameter> values)
        {
            var names = values.Select(p => p.Name).ToArray();
            var sql = string.Format("insert into {0} ({1}) values ({2})", table, string.Join(", ", names), string.Join(", ", names.Select(n => "?")));
            return this.ExecuteNonQuery(sql, values);
        }

        /// <summary>
        /// Update records.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="values">Field names and values.</param>
        /// <param name="wheres">Conditions.</param>
        /// <returns>The count of updated records.</returns>
        public override int Update(string table, IEnumerable<Fensavex.Db.Parameter> values, IEnumerable<Fensavex.Db.Parameter> wheres)
        {
            this.SetParameters(values);
            var sql = string.Format("update {0} set {1}", table, string.Join(", ", values.Select(p => p.Name + " = ?")));
            return this.ExecuteNonQuery(sql + this.CreateWhereString(wheres));
        }

        /// <summary>
        /// Delete records.
        /// </summary>
        /// <param name="table">Target table name.</param>
        /// <param name="wheres">Conditions.</param>
        /// <returns>The count of deleted records.</returns>
        public override int Delete(string table, IEnumerable<Fensavex.Db.Parameter> wheres)
        {
            return this.ExecuteNonQuery("delete from " + table + this.CreateWhereString(wheres));
        }

        /// <summary>
        /// Create the where clause of the conditions, their values set as database parameters.
        /// </summary>
        /// <param name="wheres">Conditions.</param>
        /// <returns>The where clause, or an empty string.</returns>
        private string CreateWhereString(IEnumerable<Fensavex.Db.Parameter> wheres)
        {
            var sql = string.Empty;
            var conditions = new string[0];
            if (wheres != null)
            {
                conditions = wheres.Select(p => this.CreateConditionString(p))
                                    .ToArray();
            }
            if (0 < conditions.Length)
            {
                sql += " where 1 = 1";
                Func<string, bool> check = s => s.ToUpper().Trim().StartsWith("AND ")
                                                     || s.ToUpper().Trim().StartsWith("OR ");
                var where2 = conditions.Select(s => (check(s) ? " " : " and ") + s).ToArray();
                sql += string.Join(string.Empty, where2);
            }
            return sql;
        }

        /// <summary>
        /// Create conditional string for SQL.
        /// </summary>
        /// <param name="param">The parameter information.</param>
        /// <returns>Conditional string for SQL.</returns>
        private string CreateConditionString(Parameter param)
        {
            var name = param.Name.Trim();
            var upperName = name.ToUpper();
            var where = "1 = 1";
            var prebr = string.Empty;
            var postbr = string.Empty;
            Action<string> verifyTriming = (word) =>
            {
                name = name.Substring(0, name.Length - word.Length);
                where = name + word;
            };
            Action<string> multipleValueTriming = (word) =>
            {
                var values = (object[])param.Value;
                var placeHolders = Enumerable.Range(0, values.Length).Select(i => "?").ToArray();
                foreach (var value in values)
                {
                    this.Command.Parameters.Add(this.CreateDbParameter(value, Parameter.GetDbType(value)));
                }
                name = name.Substring(0, name.Length - word.Length);
                where = $"{name} {word} ({string.Join(",", placeHolders)})";
            };
            Action<string> betweenTriming = (word) =>
            {
                name = name.Substring(0, name.Length - word.Length);
                where = name + word + " ? AND ?";
                var values = (object[])param.Value;
                this.Command.Parameters.Add(this.CreateDbParameter(values[0], Parameter.GetDbType(values[0])));
                this.Command.Parameters.Add(this.CreateDbParameter(values[1], Parameter.GetDbType(values[1])));
            };

            // triming parenthesis.
            if (upperName.StartsWith("("))
            {
                prebr = "(";
                name = name.Substring(1, name.Length - 1);
                upperName = name.ToUpper();
            }
            if (upperName.EndsWith(")"))
            {
                postbr = ")";
                name = name.Substring(0, name.Length - 1);
                upperName = name.ToUpper();
            }

            // now determine the type of the condition. and split the original field name.

            // This conditional statement order is important.
            if (upperName.EndsWith(" IS NULL"))
            {
                // 'is null' case
                verifyTriming(" IS NULL");
            }
            else if (upperName.EndsWith(" IS NOT NULL"))
            {
                // 'is not null' case
                verifyTriming(" IS NOT NULL");
            }
            else if (upperName.EndsWith(" IN"))
            {
                // 'in' case
                multipleValueTriming(" IN");
            }
            else if (upperName.EndsWith(" NOT IN"))
            {
                // 'not in' case
                multipleValueTriming(" NOT IN");
            }
            else if (upperName.EndsWith(" BETWEEN"))
            {
                // 'between' case
                betweenTriming(" BETWEEN");
            }
            else if (upperName.EndsWith(" NOT BETWEEN"))
            {
                // 'not between' case
                betweenTriming(" NOT BETWEEN");
            }
            else
            {
                var mathSymble = "=";
                if (upperName.EndsWith("<"))
                {
                    mathSymble = "<";
                }
                else if (upperName.EndsWith("<>"))
                {
                    mathSymble = "<>";
                }
                else if (upperName.EndsWith(">"))
                {
                    mathSymble = ">";
                }
                else if (upperName.EndsWith("<="))
                {
                    mathSymble = "<=";
                }
                else if (upperName.EndsWith(">="))
                {
                    mathSymble = ">=";
                }
                else if (upperName.EndsWith("="))
                {
                    mathSymble = "=";
                }
                else if (upperName.EndsWith(" NOT LIKE"))
                {
                    mathSymble = " NOT LIKE";
                }
                else if (upperName.EndsWith(" LIKE"))
                {
                    mathSymble = " LIKE";
                }
                else if (upperName.Contains(" OR "))
                {
                    mathSymble = string.Empty;
                }
                else
                {
                    name = name + "=";
                }

                if (string.IsNullOrEmpty(mathSymble))
                {
                    // interpret as SQL token as is.
                    where = name;
                }
                else
                {
                    name = name.Substring(0, name.Length - mathSymble.Length);
                    where = string.Format("{0} {1} ?", name, mathSymble);

                    // now save the value as database parameter.
                    this.Command.Parameters.Add(CreateDbParameter(param.Value, param.DbType));
                }
            }

            where = prebr + where + postbr;
            return where;
        }

        /// <summary>
        /// Creates a database parameter.
        /// </summary>
        /// <param name="value">Target value.</param>
        /// <param name="type">Target type.</param>
        /// <returns>A database parameter.</returns>
        protected override DbParameter CreateDbParameter(object value, DbType type)
        {
            return new SQLiteParameter()
            {
                Value = value,
                DbType = type,
            };
        }

        private string CreateSortOrders(OrderBy order)
        {
            return order.Name + ((order.Direction == OrderByDirection.Descending) ? " desc" : " asc");
        }
    }
}
