/*
 * Names two grid filter kinds: a distinct-value filter and a field filter.
 */
namespace GarbeNix.CarbonFramework.UI.Enums
{
    public enum RadDataGridFilterType
    {
        DistinctFilter,
        FieldFilter
    }
}
