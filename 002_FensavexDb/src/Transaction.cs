/*
 * Wraps a provider DbTransaction so Commit and Rollback become no-ops once the token is gone or
 * reports no connection, and disposal runs only once.
 */
using System;
using System.Data.Common;

namespace Fensavex.Db
{
    public class Transaction : IDisposable
    {
        private bool disposed;

        /// <summary>
        /// Internal, so code outside this assembly obtains one through Connector.BeginTransaction.
        /// </summary>
        internal Transaction(DbTransaction token)
        {
            Token = token;
        }

        public DbTransaction Token
        {
            get;
            private set;
        }

        public void Commit()
        {
            if (Token != null && Token.Connection != null)
            {
                Token.Commit();
            }
        }

        public void Rollback()
        {
            if (Token != null && Token.Connection != null)
            {
                Token.Rollback();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
            {
                return;
            }
            // Clearing Token after disposing it is what turns later Commit and Rollback calls into
            // no-ops.
            if (disposing && Token != null)
            {
                using (Token)
                {
                }
                Token = null;
            }
            disposed = true;
        }
    }
}
