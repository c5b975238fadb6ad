/*
 * Four filter states with explicit integer values from 0 to 3.
 */
namespace GarbeNix.CarbonFramework.UI.WrapperModels
{
    public enum FilterState : int
    {
        None = 0,
        Excluded = 1,
        ExcludedByParent = 2,
        Included = 3
    }
}
