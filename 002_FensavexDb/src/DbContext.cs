using System;
using System.Collections.Generic;
using System.Data.Linq;
using System.Data;

namespace Fensavex.Db
{
    public class DbContext : DataContext
    {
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

        public override void SubmitChanges(ConflictMode failureMode)
        {
            ChangeSet chg = GetChangeSet();
            foreach(var i in chg.Inserts)
            {
                foreach(var v in BeforeInsert)
                {
                    v.Invoke(this, i);
                }
            }
            foreach(var v in chg.Updates)
            {
                foreach(var x in BeforeUpdate)
                {
                    x.Invoke(this, v);
                }
            }
            foreach(var v in chg.Deletes)
            {
                foreach(var x in BeforeDelete)
                {
                    x.Invoke(this, v);
                }
            }
            base.SubmitChanges(failureMode);
        }
    }
}
