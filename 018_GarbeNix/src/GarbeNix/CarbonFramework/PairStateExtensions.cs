namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides extension methods for <see cref="PairState"/>.
    /// </summary>
    public static class PairStateExtensions
    {
        #region extension methods

        /// <summary>
        /// Converts a <see cref="PairState"/> to it's <see cref="ChildContentStates"/> equivalent.
        /// </summary>
        /// <param name="state">The state to convert.</param>
        /// <returns>The converted state.</returns>
        public static ChildContentStates ToChildContentState(this PairState state)
        {
            // Any state not listed, including Equal, maps to ChildContentStates.Equal.
            switch (state)
            {
                case PairState.LeftOnly:
                    return ChildContentStates.LeftOnly;

                case PairState.RightOnly:
                    return ChildContentStates.RightOnly;

                case PairState.NotEqual:
                    return ChildContentStates.NotEqual;

                default:
                    return ChildContentStates.Equal;
            }
        }

        #endregion
    }
}
