namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// The region mode for the component
    /// </summary>
    public enum RegionMode
    {
        /// <summary>
        /// Row and column start and end are used
        /// </summary>
        Region,

        /// <summary>
        /// A named range in the file is used
        /// </summary>
        NamedRange
    }
}
