/*
 * Sort direction used by OrderBy, with Ascending as the zero default.
 */
namespace Fensavex.Db
{
    public enum OrderByDirection
    {
        Ascending = 0,
        Descending = 1,
    }
}
