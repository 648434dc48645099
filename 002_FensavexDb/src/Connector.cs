/*
 * Holds one static DbConnection shared by every Connector and hands out Commanders, Contexts and
 * Transactions that run on it, keeping each in a list. The Connection getter creates the
 * connection lazily through the overridable CreateConnection and reopens it when closed or broken
 * before returning it. Commanders and Contexts register themselves on construction; Dispose
 * disposes everything in the lists and then every transaction begun here, so any AutoCommit commit
 * runs while the transaction token is still alive.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data.Common;
using System.Data;

namespace Fensavex.Db
{
    public class Connector : IDisposable
    {
        private bool disposed;

        /// <summary>
        /// CommandTimeout defaults to 600; ConnectionString is left null.
        /// </summary>
        static Connector()
        {
            CommandTimeout = 600;
            DataSource = string.Empty;
            Password = string.Empty;
        }

        public static int CommandTimeout
        {
            get;
            set;
        }

        public static string DataSource
        {
            get;
            set;
        }

        public static string Password
        {
            get;
            set;
        }

        public static string ConnectionString
        {
            get;
            set;
        }

        /// <summary>
        /// Static, so every Connector instance and every commander or context shares this one
        /// connection.
        /// </summary>
        public static DbConnection SingleConnection
        {
            get;
            private set;
        }

        public static Func<DbConnection> CreateSingleConnection
        {
            get;
            set;
        }

        /// <summary>
        /// Disposes the shared connection and clears it, so the next Connection access builds a new
        /// one through CreateConnection.
        /// </summary>
        public static void CloseSingleConnection()
        {
            using (SingleConnection)
            {
            }
            SingleConnection = null;
        }

        public Connector()
        {
            Commanders = new List<Commander>();
            Transactions = new List<Transaction>();
            Contexts = new List<Context>();
        }

        protected List<Commander> Commanders
        {
            get;
            set;
        }

        protected List<Transaction> Transactions
        {
            get;
            set;
        }

        protected List<Context> Contexts
        {
            get;
            set;
        }

        protected internal DbConnection Connection
        {
            get
            {
                if (SingleConnection == null)
                {
                    SingleConnection = CreateConnection();
                }
                // Other states such as Connecting or Executing fall through, and the connection is
                // returned as it is.
                switch (SingleConnection.State)
                {
                    case ConnectionState.Open:
                        break;

                    case ConnectionState.Closed:
                        SingleConnection.Open();
                        break;

                    // A broken connection must be closed before Open can be called again.
                    case ConnectionState.Broken:
                        SingleConnection.Close();
                        SingleConnection.Open();
                        break;
                }
                return SingleConnection;
            }
        }

        /// <summary>
        /// Base returns null; a provider subclass supplies the concrete connection.
        /// </summary>
        protected virtual DbConnection CreateConnection()
        {
            return null;
        }

        /// <summary>
        /// The wrapper is kept in Transactions until Dispose, so it is disposed with the connector
        /// even if no commander or context releases it.
        /// </summary>
        public Transaction BeginTransaction()
        {
            DbTransaction token = Connection.BeginTransaction();
            Transaction transaction = new Transaction(token);
            Transactions.Add(transaction);
            return transaction;
        }

        public Commander CreateCommander()
        {
            return CreateCommander(null);
        }

        public virtual Commander CreateCommander(Transaction transaction)
        {
            return new Commander(this, transaction);
        }

        public virtual Commander CreateCommander(bool setNewTransaction)
        {
            return new Commander(this, setNewTransaction);
        }
        
        protected internal DbCommand CreateCommand()
        {
            return Connection.CreateCommand();
        }

        protected internal void AddCommander(Commander commander)
        {
            Commanders.Add(commander);
        }

        /// <summary>
        /// Checking membership and removing before disposing stops the recursion: Commander.Dispose
        /// calls back here, and on that call the commander is no longer listed.
        /// </summary>
        public void ReleaseCommander(Commander commander)
        {
            if (!Commanders.Contains(commander))
            {
                return;
            }
            Commanders.Remove(commander);
            using (commander)
            {
            }
        }

        internal DbContext CreateDataContext()
        {
            return new DbContext(Connection);
        }

        public virtual Context CreateContext()
        {
            return CreateContext(null);
        }

        public virtual Context CreateContext(bool setNewTransaction)
        {
            return new Context(this, setNewTransaction);
        }

        public virtual Context CreateContext(Transaction transaction)
        {
            return new Context(this, transaction);
        }

        protected internal void AddContext(Context context)
        {
            Contexts.Add(context);
        }

        public virtual void CompactDataBase()
        {
        }

        /// <summary>
        /// Removes and disposes; Context.Dispose uses RemoveContexts instead, which removes without
        /// disposing, so the two never call each other in a loop.
        /// </summary>
        public void ReleaseContext(Context context)
        {
            if (context == null)
            {
                return;
            }
            if (!Contexts.Contains(context))
            {
                return;
            }
            Contexts.Remove(context);
            using (context)
            {
            }
        }

        /// <summary>
        /// Removes only; null or unknown contexts are ignored.
        /// </summary>
        public void RemoveContexts(Context context)
        {
            if (context == null)
            {
                return;
            }
            if (!Contexts.Contains(context))
            {
                return;
            }
            Contexts.Remove(context);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Each list is copied with ToList because disposing a commander or context removes it from
        /// the list being iterated. Transactions go last so commits triggered by commander or
        /// context disposal still find a live token.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
            {
                return;
            }
            if (disposing)
            {
                foreach (var commander in Commanders.ToList())
                {
                    using (commander)
                    {
                    }
                }
                Commanders.Clear();
                foreach (var context in Contexts.ToList())
                {
                    using (context)
                    {

                    }
                }
                Contexts.Clear();
                foreach( var tran in Transactions.ToList())
                {
                    using( tran)
                    {
                        
                    }
                }
                Transactions.Clear();
            }
            disposed = true;
        }
    }
}
