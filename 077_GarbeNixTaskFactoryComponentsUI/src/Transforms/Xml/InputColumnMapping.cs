using ZENMEFEN.TaskFactory.DimensionMerge;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{
    /// <summary>
    /// Holds mappings between the output columns to their respective parents
    /// </summary>
    internal class InputColumnMapping
    {
        /// <summary>
        /// Gets or sets the parent ID.
        /// </summary>
        public string ParentID { get; set; }

        /// <summary>
        /// Gets or sets the child ID.
        /// </summary>
        public string ChildID { get; set; }

        /// <summary>
        /// Gets or sets the mapping list.
        /// </summary>
        public DtsMappingSurfaceControlWrapper.MappingList MappingsList { get; set; }
    }
}
