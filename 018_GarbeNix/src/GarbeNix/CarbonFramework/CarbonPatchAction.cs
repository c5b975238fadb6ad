namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// The types of patch actions.
    /// </summary>
    public enum CarbonPatchAction
    {
        /// <summary>
        /// No patch action.
        /// </summary>
        None,

        /// <summary>
        /// Add the object indicated by the key.
        /// </summary>
        Add,

        /// <summary>
        /// Remove the object indicated by the key.
        /// </summary>
        Remove,

        /// <summary>
        /// Change the object indicated by the key.
        /// </summary>
        Change
    }
}
