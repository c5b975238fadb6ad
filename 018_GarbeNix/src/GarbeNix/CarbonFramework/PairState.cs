/*
 * Outcome of comparing two items: one side only, equal, or different.
 */
namespace GarbeNix.CarbonFramework
{
    public enum PairState
    {
        LeftOnly,

        RightOnly,

        Equal,

        NotEqual
    }
}
