/*
 * Wraps a LINQ to SQL DbContext built on the connector's shared connection and ties it to an
 * optional Transaction whose token becomes DataContext.Transaction. Table access, refresh and
 * insert or delete queuing pass straight through to the DataContext. Commit submits queued changes
 * and then commits the token; Rollback rolls the token back and turns off AutoCommit. On Dispose
 * an AutoCommit context submits any pending changes and commits its transaction, then removes
 * itself from the connector's list.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.Linq;
using System.Linq.Expressions;

namespace Fensavex.Db
{
    public class Context : IDisposable
    {
        private Connector parent;
        private bool disposed;

        public Context(Connector connector)
            : this(connector, null)
        {
        }

        /// <summary>
        /// AutoCommit follows the flag, so only a context that began its own transaction commits on
        /// Dispose; the other constructors leave it false.
        /// </summary>
        public Context(Connector connector, bool setNewTransaction)
            : this(connector, setNewTransaction ? connector.BeginTransaction() : null)
        {
            AutoCommit = setNewTransaction;
        }

        /// <summary>
        /// Registering with the connector lets Connector.Dispose dispose this context.
        /// </summary>
        public Context(Connector connector, Transaction transaction)
        {
            parent = connector;
            DataContext = parent.CreateDataContext();
            SetTransaction(transaction);
            parent.AddContext(this);
        }

        public DataContext DataContext
        {
            get;
            private set;
        }

        public bool AutoCommit
        {
            get;
            set;
        }

        public ChangeConflictCollection ChangeConflicts
        {
            get
            {
                return DataContext.ChangeConflicts;
            }
        }

        /// <summary>
        /// Holds the wrapper separately from DataContext.Transaction, which holds only the raw
        /// token; Commit and Rollback clear the token but leave this wrapper set.
        /// </summary>
        private Transaction transaction
        {
            get;
            set;
        }

        public Table<T> GetTable<T>()
            where T : class
        {
            return DataContext.GetTable<T>();
        }

        public void Refresh<T>()
            where T : class
        {
            Refresh<T>(RefreshMode.OverwriteCurrentValues); 
        }

        public void Refresh<T>(RefreshMode mode)
            where T : class
        {
            Refresh<T>(mode, GetTable<T>()); 
        }

        public void Refresh<T>(RefreshMode mode, Table<T> table)
            where T : class
        {
            DataContext.Refresh(mode, table);
        }

        public void Refresh<T>(RefreshMode mode, IEnumerable<T> targets)
        {
            DataContext.Refresh(mode, targets);
        }

        public void Refresh<T>(RefreshMode mode, params T[] objects)
            where T : class
        {
            DataContext.Refresh(mode, objects);
        }

        public Transaction GetTransaction()
        {
            return transaction;
        }

        /// <summary>
        /// Null detaches the DataContext from any transaction.
        /// </summary>
        public void SetTransaction(Transaction transaction)
        {
            this.transaction = transaction;
            if (transaction != null)
            {
                DataContext.Transaction = transaction.Token;
            }
            else
            {
                DataContext.Transaction = null;
            }
        }

        /// <summary>
        /// The new transaction replaces any earlier one on this context without committing or
        /// disposing it; the connector still disposes it later.
        /// </summary>
        public void BeginTransaction()
        {
            Transaction t = parent.BeginTransaction();
            SetTransaction(t);
        }

        public void InsertOnSubmit<T>(T entity)
            where T : class
        {
            GetTable<T>().InsertOnSubmit(entity);
        }

        public void InsertAllOnSubmit<T>(IEnumerable<T> collection)
            where T : class
        {
            GetTable<T>().InsertAllOnSubmit(collection);
        }

        public void DeleteOnSubmit<T>(T entity)
            where T : class
        {
            GetTable<T>().DeleteOnSubmit(entity);
        }

        public void DeleteAllOnSubmit<T>(IEnumerable<T> collection)
            where T : class
        {
            GetTable<T>().DeleteAllOnSubmit(collection);
        }

        /// <summary>
        /// Commits the raw token directly, not the Transaction wrapper, after SubmitChanges has
        /// sent the pending changes inside it; clearing it afterwards makes a later Commit or
        /// Dispose skip the commit step.
        /// </summary>
        public void Commit()
        {
            DataContext.SubmitChanges();
            if (DataContext.Transaction != null)
            {
                DataContext.Transaction.Commit();
            }
            DataContext.Transaction = null;
        }

        /// <summary>
        /// Turning AutoCommit off stops Dispose from submitting changes still queued after the
        /// rollback.
        /// </summary>
        public void Rollback()
        {
            if (DataContext.Transaction != null)
            {
                DataContext.Transaction.Rollback();
            }
            DataContext.Transaction = null;
            AutoCommit = false;
        }

        public void SubmitChanges()
        {
            DataContext.SubmitChanges();
        }

        /// <summary>
        /// Only unlists this context from the connector; it does not dispose it.
        /// </summary>
        public void Release()
        {
            parent.RemoveContexts(this);
        }

        private Dictionary<Type, ITable> tables = new Dictionary<Type, ITable>();

        /// <summary>
        /// Filters the table with the entity's Equals and returns the first match, or null when
        /// none matches.
        /// </summary>
        public T Find<T>(T target)
            where T : class
        {
            Table<T> t = GetTable<T>();
            return t.Where(o => o.Equals(target)).OnceOrDefault();
        }

        public ChangeSet GetChangeSet()
        {
            return DataContext.GetChangeSet();
        }

        /// <summary>
        /// Returns the SQL that the query translates to, without running it.
        /// </summary>
        public string GetCommandText(IQueryable source)
        {
            return DataContext.GetCommand(source).CommandText;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Submission runs only when the change set has inserts, updates or deletes; Commit then
        /// submits again, finding nothing, and commits the token. Release sits in finally so a
        /// failed submit or commit still unlists the context before the DataContext is disposed.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
            {
                return;
            }
            if (disposing)
            {
                if (DataContext != null)
                {
                    using(DataContext)
                    {
                        try
                        {
                            if(AutoCommit)
                            {
                                ChangeSet changeset = GetChangeSet();
                                if(0 < changeset.Inserts.Count || 0 < changeset.Updates.Count || 0 < changeset.Deletes.Count)
                                {
                                    SubmitChanges();
                                }
                                if(DataContext.Transaction != null)
                                {
                                    Commit();
                                }
                            }
                        }
                        finally
                        {
                            Release();
                        }
                    }
                    DataContext = null;
                }
                parent = null;
            }
            disposed = true;
        }
    }
}
