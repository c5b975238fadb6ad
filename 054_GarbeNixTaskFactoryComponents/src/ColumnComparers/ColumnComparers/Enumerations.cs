/*
 * Declares an internal class with no members; it holds nothing.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers.ColumnComparers
{
    internal class Enumerations
    {
    }
}
