/*
 * Adds Once, OnceOrDefault and Limit to queries, tables and sequences; each casts to
 * IEnumerable<T>, so First, FirstOrDefault and Take run in memory over the enumerated results
 * rather than being added to the database query.
 */
using System.Linq;
using System.Collections.Generic;
using System.Data.Linq;

namespace Fensavex.Db
{
    public static class TableExtension
    {
        /// <summary>
        /// Once throws when the source is empty; OnceOrDefault returns the type's default, which is
        /// null for entity classes.
        /// </summary>
        public static T Once<T>(this IQueryable<T> table)
        {
            return ((IEnumerable<T>)table).First();
        }

        public static T OnceOrDefault<T>(this IQueryable<T> table)
        {
            return ((IEnumerable<T>)table).FirstOrDefault();
        }

        public static T Once<T>(this Table<T> table)
            where T : class
        {
            return ((IEnumerable<T>)table).First();
        }

        public static T OnceOrDefault<T>(this Table<T> table)
            where T : class
        {
            return ((IEnumerable<T>)table).FirstOrDefault();
        }

        public static T Once<T>(this IEnumerable<T> table)
        {
            return table.First();
        }

        public static T OnceOrDefault<T>(this IEnumerable<T> table)
        {
            return table.FirstOrDefault();
        }

        /// <summary>
        /// Limit yields at most limit items; a limit of zero or below yields none.
        /// </summary>
        public static IEnumerable<T> Limit<T>(this IQueryable<T> table, int limit)
        {
            return ((IEnumerable<T>)table).Take(limit);
        }

        public static IEnumerable<T> Limit<T>(this Table<T> table, int limit)
            where T : class
        {
            return ((IEnumerable<T>)table).Take(limit);
        }

        public static IEnumerable<T> Limit<T>(this IEnumerable<T> table, int limit)
            where T : class
        {
            return table.Take(limit);
        }
    }
}
