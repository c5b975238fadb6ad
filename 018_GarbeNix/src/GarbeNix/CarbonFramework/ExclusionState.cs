namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// The possible values for an object's excluded state.
    /// </summary>
    public enum ExclusionState
    {
        /// <summary>
        /// The object is included, and its children are included.
        /// </summary>
        Included,

        /// <summary>
        /// The object is included, but its children are excluded.
        /// </summary>
        IncludedForChild,

        /// <summary>
        /// The object is excluded, and its children are excluded.
        /// </summary>
        Excluded
    }
}
