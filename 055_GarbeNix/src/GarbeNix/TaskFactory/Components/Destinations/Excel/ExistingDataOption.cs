namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Options for handling existing data
    /// </summary>
    public enum ExistingDataOption
    {
        /// <summary>
        /// Clear
        /// </summary>
        Clear,

        /// <summary>
        /// Overwrite
        /// </summary>
        Overwrite,

        /// <summary>
        /// Append
        /// </summary>
        Append
    }
}
