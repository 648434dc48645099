/*
 * Pairs a column name with a sort direction, Ascending when none is given.
 */
namespace Fensavex.Db
{
    public class OrderBy
    {
        public string Name { get; set; }
        public OrderByDirection Direction { get; set; }

        public OrderBy(string name)
            : this(name, OrderByDirection.Ascending)
        {
        }

        public OrderBy(string name, OrderByDirection direction)
        {
            Name = name;
            Direction = direction;
        }
    }
}
