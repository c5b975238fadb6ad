namespace GarbeNix.DataGeneration.Enums
{
    /// <summary>
    /// An enum describing how the data updates its current data.
    /// </summary>
    public enum DataGenerationUpdateMode
    {
        /// <summary>
        /// Unknown is the only member, so every value of this enum is the default.
        /// </summary>
        Unknown = 0
    }
}
