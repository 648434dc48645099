/*
 * Runs SQL through one DbCommand created on the connector's shared connection and exposes the open
 * data reader through indexers that map null and DBNull to a caller default. Each Execute method
 * loads the Parameter list into the command, closes any earlier reader, sets the text, runs it and
 * clears the parameters again even when execution throws. Select, Count, Insert, Update, Delete,
 * CreateCommandText and CreateDbParameter have empty or null-returning base bodies that a provider
 * subclass overrides. A commander registers with its Connector when built and unregisters in
 * Dispose, which closes the reader, commits a command transaction when AutoCommit is set and
 * disposes the command.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Common;
using System.Data;

namespace Fensavex.Db
{
    public class Commander : IDisposable
    {
        /// <summary>
        /// Bracket and operator fragments for subclasses that assemble WHERE clauses; the keyword
        /// fragments begin with a space so they can be appended straight after a column name.
        /// </summary>
        protected const string BEFORE_BRACKET = "(";
        protected const string AFTER_BRACKET = ")";

        #region Parameter

        protected const string PARAM_IS_NULL = " IS NULL";
        protected const string PARAM_IS_NOT_NULL = " IS NOT NULL";
        protected const string PARAM_UNDER = "<=";
        protected const string PARAM_BIGGER = ">=";
        protected const string PARAM_FOLLOWING = "<";
        protected const string PARAM_ABOVE = ">";
        protected const string PARAM_EQUAL = "=";
        protected const string PARAM_NOT_EQUAL = "<>";
        protected const string PARAM_IN = " IN";
        protected const string PARAM_NOT_IN = " NOT IN";
        protected const string PARAM_BETWEEN = " BETWEEN";
        protected const string PARAM_NOT_BETWEEN = " NOT BETWEEN";
        protected const string PARAM_LIKE = " LIKE";
        protected const string PARAM_NOT_LIKE = " NOT LIKE";
        protected const string MATCH = " MATCH";

        #endregion



        /// <summary>
        /// Starts with no transaction, and AutoCommit stays false, so a transaction attached later
        /// through SetTransaction is not committed by Dispose.
        /// </summary>
        public Commander(Connector connector)
            : this(connector, null)
        {
        }

        /// <summary>
        /// The chained constructor runs first and begins a transaction on the connector when asked;
        /// AutoCommit is then set true in both cases, so Dispose commits whatever transaction the
        /// command holds.
        /// </summary>
        public Commander(Connector connector, bool setNewTransaction)
            : this(connector, setNewTransaction ? connector.BeginTransaction() : null)
        {
            AutoCommit = true;
        }

        private Connector connector;

        /// <summary>
        /// Creating the command goes through Connector.Connection, which opens the shared
        /// connection if it is closed; registering with the connector lets Connector.Dispose
        /// dispose this commander.
        /// </summary>
        public Commander(Connector connector, Transaction transaction)
        {
            this.connector = connector;
            Command = connector.CreateCommand();
            if (transaction != null)
            {
                SetTransaction(transaction);
            }
            connector.AddCommander(this);
        }

        public object this[int index]
        {
            get
            {
                return this[index, null];
            }
        }

        public object this[string name]
        {
            get
            {
                return this[name, null];
            }
        }

        /// <summary>
        /// Reads a column of the current row of Reader, so an execution that sets Reader and a true
        /// Read must come first; e.g. a DBNull column read with default 0 returns 0.
        /// </summary>
        public object this[int index, object @default]
        {
            get
            {
                object value = Reader[index];
                if (IsNull(value))
                {
                    return @default;
                }
                else
                {
                    return value;
                }
            }
        }

        public object this[string name, object @default]
        {
            get
            {
                object value = Reader[name];
                if (IsNull(value))
                {
                    return @default;
                }
                else
                {
                    return value;
                }
            }
        }

        /// <summary>
        /// Set only through SetTransaction, which also attaches its token to the command.
        /// </summary>
        public Transaction Transaction
        {
            get;
            protected set;
        }

        protected DbCommand Command
        {
            get;
            set;
        }

        protected DbDataReader Reader
        {
            get;
            set;
        }

        public string CommandText
        {
            get
            {
                return Command.CommandText;
            }
            set
            {
                Command.CommandText = value;
            }
        }

        public bool AutoCommit
        {
            get;
            set;
        }

        public bool Read()
        {
            return Reader.Read();
        }

        public void SetTransaction(Transaction transaction)
        {
            // Assigns the wrapper and hands its DbTransaction token to the command in one
            // expression, keeping the two in step.
            Command.Transaction = (Transaction = transaction).Token;
        }

        private void SetCommandText(string commandText)
        {
            CommandText = commandText;
        }

        /// <summary>
        /// Both enumerations are lazy and read Reader when enumerated, so consume them before the
        /// next Execute call closes or replaces the reader.
        /// </summary>
        public IEnumerable<string> GetFields()
        {
            return Enumerable.Range(0, Reader.FieldCount).Select(i => Reader.GetName(i));
        }

        public IEnumerable<object> GetValues()
        {
            return Enumerable.Range(0, Reader.FieldCount).Select(i => this[i, null]);
        }

        private bool IsNull(object value)
        {
            return DBNull.Value.Equals(value) || value == null;
        }

        protected string CreateCommandText(string field, string table, string where, string order)
        {
            return CreateCommandText(field, table, where, order, -1);
        }

        protected string CreateCommandText(string field, string table, string where, string order, int limit)
        {
            return CreateCommandText(field, table, where, order, limit, -1);
        }

        /// <summary>
        /// Limit and offset arrive as -1 from the shorter overloads when not given; the base
        /// returns an empty string and subclasses build the SELECT text.
        /// </summary>
        protected virtual string CreateCommandText(string field, string table, string where, string order, int limit, int offset)
        {
            return string.Empty;
        }

        /// <summary>
        /// A null collection leaves the command's current parameters untouched; otherwise they are
        /// replaced. Only each item's Value and DbType reach CreateDbParameter, so Name is not
        /// passed on by this path.
        /// </summary>
        protected void SetParameters(IEnumerable<Parameter> collection)
        {
            if (collection == null)
            {
                return;
            }
            ReleaseParameters();
            foreach (var item in collection)
            {
                Command.Parameters.Add(CreateDbParameter(item.Value, item.DbType));
            }
        }

        protected virtual DbParameter CreateDbParameter(Parameter param)
        {
            return null;
        }

        /// <summary>
        /// Base returns null; a provider subclass builds the DbParameter.
        /// </summary>
        protected virtual DbParameter CreateDbParameter(object value, DbType type)
        {
            return null;
        }

        protected void ReleaseParameters()
        {
            Command.Parameters.Clear();
        }

        public void ExecuteReader(string commandText)
        {
            ExecuteReader(commandText, null);
        }

        /// <summary>
        /// Parameters are loaded before the old reader is closed and the text set; the finally
        /// clears them so a failed run does not carry them into the next command. The new reader
        /// stays open on Command until the next Execute call or Dispose.
        /// </summary>
        public void ExecuteReader(string commandText, IEnumerable<Parameter> parameters)
        {
            SetParameters(parameters);
            ReleaseReader();
            SetCommandText(commandText);
            try
            {
                Reader = Command.ExecuteReader();
            }
            finally
            {
                ReleaseParameters();
            }
        }

        public int ExecuteNonQuery(string commandText)
        {
            return ExecuteNonQuery(commandText, null);
        }

        /// <summary>
        /// Same sequence as ExecuteReader, but returns the affected-row count reported by the
        /// provider.
        /// </summary>
        public int ExecuteNonQuery(string commandText, IEnumerable<Parameter> parameters)
        {
            SetParameters(parameters);
            ReleaseReader();
            SetCommandText(commandText);
            try
            {
                return Command.ExecuteNonQuery();
            }
            finally
            {
                ReleaseParameters();
            }
        }

        public object ExecuteScalar(string commandText)
        {
            return ExecuteScalar(commandText, null);
        }

        public object ExecuteScalar(string commandText, IEnumerable<Parameter> parameters)
        {
            return ExecuteScalar(commandText, parameters, null);
        }

        public object ExecuteScalar(string commandText, object @default)
        {
            return ExecuteScalar(commandText, null, @default);
        }

        /// <summary>
        /// A null or DBNull scalar, including the null returned for an empty result, is replaced by
        /// the default.
        /// </summary>
        public object ExecuteScalar(string commandText, IEnumerable<Parameter> parameters, object @default)
        {
            SetParameters(parameters);
            ReleaseReader();
            SetCommandText(commandText);
            object obj;
            try
            {
                obj = Command.ExecuteScalar();
            }
            finally
            {
                ReleaseParameters();
            }
            if (IsNull(obj))
            {
                obj = @default;
            }
            return obj;
        }

        /// <summary>
        /// Returns the value unchanged when it is already a T, otherwise converts it to T or to the
        /// underlying type of a nullable T; e.g. T = int? with a long 5 result gives ChangeType(5L,
        /// int) = 5.
        /// </summary>
        public T ExecuteScalar<T>(string commandText, IEnumerable<Parameter> parameters, T @default)
        {
            object value = ExecuteScalar(commandText, parameters, (object)@default);
            return value is T ? (T)value : (T)Convert.ChangeType(value, Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T));
        }

        public void Select(string table)
        {
            Select(table, null);
        }

        public void Select(string table, IEnumerable<Parameter> wheres)
        {
            Select(table, wheres, null);
        }

        public void Select(string table, IEnumerable<Parameter> wheres, IEnumerable<OrderBy> orderbys)
        {
            Select(table, wheres, orderbys, -1);
        }

        public void Select(string table, IEnumerable<Parameter> wheres, IEnumerable<OrderBy> orderbys, int limit)
        {
            Select(table, wheres, orderbys, limit, -1);
        }

        /// <summary>
        /// Base does nothing; Exists calls Read right after Select, so it needs an override that
        /// leaves Reader set.
        /// </summary>
        public virtual void Select(string table, IEnumerable<Parameter> wheres, IEnumerable<OrderBy> orderbys, int limit, int offset)
        {
        }

        public virtual void Select(string table, string wheres, string orderbys, int limit, int offset)
        {
        }

        public virtual long Count(string table, IEnumerable<Parameter> wheres)
        {
            return 0L;
        }

        public virtual long Count(string table, string whereString)
        {
            return 0L;
        }

        /// <summary>
        /// The cast picks the parameter-list overload, since a bare null would match both Count
        /// overloads.
        /// </summary>
        public long Count(string table)
        {
            return Count(table, (IEnumerable<Parameter>)null);
        }

        public bool Exists(string table)
        {
            return Exists(table, null);
        }

        /// <summary>
        /// True when the selected rows include at least one; the reader stays open, positioned on
        /// that first row.
        /// </summary>
        public bool Exists(string table, IEnumerable<Parameter> wheres)
        {
            Select(table, wheres);
            return Read();
        }

        public virtual int Insert(string table, IEnumerable<Parameter> values)
        {
            return 0;
        }

        public virtual int Update(string table, IEnumerable<Parameter> values, IEnumerable<Parameter> wheres)
        {
            return 0;
        }

        public virtual int Delete(string table, IEnumerable<Parameter> wheres)
        {
            return 0;
        }

        /// <summary>
        /// Updates the rows matched by wheres when any exist, otherwise inserts values.
        /// </summary>
        public virtual int Replace(string table, IEnumerable<Parameter> values, IEnumerable<Parameter> wheres)
        {
            if (Exists(table, wheres))
            {
                return Update(table, values, wheres);
            }
            else
            {
                return Insert(table, values);
            }
        }

        /// <summary>
        /// Commits only under AutoCommit, disposes the wrapper either way, then clears both the
        /// property and the command's reference.
        /// </summary>
        private void ReleaseTransaction()
        {
            if (Transaction != null)
            {
                using (Transaction)
                {
                    if (AutoCommit)
                    {
                        Transaction.Commit();
                    }
                }
                Transaction = null;
                Command.Transaction = null;
            }
        }

        /// <summary>
        /// Disposing the reader closes it, which frees the command for its next execution.
        /// </summary>
        private void ReleaseReader()
        {
            if (Reader != null)
            {
                using (Reader)
                {
                }
                Reader = null;
            }
        }

        /// <summary>
        /// Commits through the Transaction wrapper only when the command still holds a token and
        /// AutoCommit is set, detaches the token, then disposes the command.
        /// </summary>
        private void ReleaseCommand()
        {
            if (Command != null)
            {
                using (Command)
                {
                    if (Command.Transaction != null && AutoCommit)
                    {
                        Transaction.Commit();
                    }
                    Command.Transaction = null;
                }
                Command = null;
            }
        }

        /// <summary>
        /// The reader is closed before the command commits and is disposed. ReleaseCommander
        /// removes this commander and calls Dispose again; that second call finds Reader and
        /// Command already null and the commander no longer listed, so it returns without further
        /// work.
        /// </summary>
        public void Dispose()
        {
            ReleaseReader();
            ReleaseCommand();
            connector.ReleaseCommander(this);
        }
    }
}
