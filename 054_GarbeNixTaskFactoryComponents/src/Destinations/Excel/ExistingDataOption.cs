namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Existing data options
    /// </summary>
    public enum ExistingDataOption
    {
        /// <summary>
        /// The clear
        /// </summary>
        Clear = 0,

        /// <summary>
        /// The overwrite
        /// </summary>
        Overwrite = 1,

        /// <summary>
        /// The append
        /// </summary>
        Append = 2,
    }
}
