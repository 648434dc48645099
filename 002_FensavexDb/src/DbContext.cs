/*
 * Extends the LINQ to SQL DataContext with static hook lists that run for every pending insert,
 * update and delete just before changes are submitted.
 */
using System;
using System.Collections.Generic;
using System.Data.Linq;
using System.Data;

namespace Fensavex.Db
{
    public class DbContext : DataContext
    {
        /// <summary>
        /// The lists are static, so a handler added once applies to every DbContext instance.
        /// </summary>
        static DbContext()
        {
            BeforeInsert = new List<Action<DbContext, object>>();
            BeforeUpdate = new List<Action<DbContext, object>>();
            BeforeDelete = new List<Action<DbContext, object>>();
        }

        public static List<Action<DbContext, object>> BeforeInsert
        {
            get;
            private set;
        }

        public static List<Action<DbContext, object>> BeforeUpdate
        {
            get;
            private set;
        }

        public static List<Action<DbContext, object>> BeforeDelete
        {
            get;
            private set;
        }

        public DbContext(IDbConnection connection)
            : base(connection)
        {
        }

        /// <summary>
        /// The parameterless SubmitChanges called by Context routes here. Handlers run entity by
        /// entity, inserts first, then updates, then deletes, before base.SubmitChanges writes
        /// anything; an exception from a handler stops the submit.
        /// </summary>
        public override void SubmitChanges(ConflictMode failureMode)
        {
            ChangeSet changeSet = GetChangeSet();
            foreach(var entity in changeSet.Inserts)
            {
                foreach(var handler in BeforeInsert)
                {
                    handler.Invoke(this, entity);
                }
            }
            foreach(var entity in changeSet.Updates)
            {
                foreach(var handler in BeforeUpdate)
                {
                    handler.Invoke(this, entity);
                }
            }
            foreach(var entity in changeSet.Deletes)
            {
                foreach(var handler in BeforeDelete)
                {
                    handler.Invoke(this, entity);
                }
            }
            base.SubmitChanges(failureMode);
        }
    }
}
