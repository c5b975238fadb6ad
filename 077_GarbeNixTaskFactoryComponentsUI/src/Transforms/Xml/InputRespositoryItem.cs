using DevExpress.XtraEditors.Repository;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{
    /// <summary>
    /// Holds Mappings RepositoryItems for Root Nodes and Child Nodes
    /// </summary>
    internal class InputRespositoryItem
    {
        /// <summary>
        /// Gets or sets the input ID.
        /// </summary>
        public string InputId { get; set; }

        /// <summary>
        /// Gets or sets the repository item.
        /// </summary>
        public RepositoryItemLookUpEdit RepositoryItem { get; set; }
    }
}
