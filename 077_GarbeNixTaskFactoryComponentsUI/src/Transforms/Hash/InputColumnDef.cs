/*
 * Holds one input column's lineage ID, name, sort position and selection state as plain settable
 * properties.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.Hash
{
    internal class InputColumnDef
    {
        public int LineageId { get; set; }

        public string Name { get; set; }

        public int SortOrder { get; set; }

        public bool IsSelected { get; set; }
    }
}
