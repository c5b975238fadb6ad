/*
 * Pairs the left and right references that share one key, with their comparison state.
 */
namespace GarbeNix.CarbonFramework
{
    public interface ICarbonReferenceComparisonPair
    {
        ICarbonObjectReference LeftReference { get; }

        string ReferenceKey { get; }

        ICarbonObjectReference RightReference { get; }

        PairState State { get; }
    }
}
