/*
 * Three outcomes of comparing a source value with a target.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public enum DataDifferenceType
    {
        SourceIsGreater = 0,
        TargetIsGreater = 1,
        None = 2
    }
}
