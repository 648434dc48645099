/*
 * Ordered list of OrderBy entries addressed by column name.
 */
using System.Collections.Generic;
using System.Linq;

namespace Fensavex.Db
{
    public class OrderByCollection : List<OrderBy>
    {
        public OrderByCollection()
        { }

        public OrderByCollection(IEnumerable<OrderBy> collection)
        {
            AddRange(collection);
        }

        public OrderByCollection(params OrderBy[] collection)
        {
            AddRange(collection);
        }

        /// <summary>
        /// Looks up the first entry with the given name; reading a missing name throws
        /// KeyNotFoundException, writing a missing name appends a new entry, and writing an
        /// existing name changes only that first entry's direction.
        /// </summary>
        public OrderByDirection this[string name]
        {
            get
            {
                OrderBy p = this.Where(obj => obj.Name == name).FirstOrDefault();
                if (p == null)
                {
                    throw new KeyNotFoundException("指定されたキーはディレクトリ内に存在しませんでした。");
                }
                return p.Direction;
            }
            set
            {
                OrderBy p = this.Where(obj => obj.Name == name).FirstOrDefault();
                if (p == null)
                {
                    Append(name, value);
                }
                else
                {
                    p.Direction = value;
                }
            }
        }

        /// <summary>
        /// Append adds without checking for an existing name, so duplicates are possible and the
        /// indexer then sees only the first.
        /// </summary>
        public void Append(string name)
        {
            Append(name, OrderByDirection.Ascending);
        }

        public void Append(string name, OrderByDirection direction)
        {
            Add(new OrderBy(name, direction));
        }
    }
}
