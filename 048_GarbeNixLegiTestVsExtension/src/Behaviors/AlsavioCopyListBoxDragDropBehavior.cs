using System.Runtime.InteropServices;

namespace GarbeNix.LegiTest.VsExtension.Behaviors
{
    /// <summary>
    /// A custom list box drag/drop behavior for drag dropping some list 
    /// box contents onto something else. This does a copy instead of a move operation.
    /// </summary>
    [ComVisible(false)]
    public sealed class AlsavioCopyListBoxDragDropBehavior : AlsavioRadListBoxDragDropBehavior
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AlsavioCopyListBoxDragDropBehavior"/> class.
        /// </summary>
        public AlsavioCopyListBoxDragDropBehavior()
        {
            // CanStartDrag then records the dragged item as a copy, so IsMovingItems returns false
            // and drops report DragDropEffects.Copy.
            IsCopyOperation = true;
        } // ctor()
    } // AlsavioCopyListBoxDragDropBehavior
} // GarbeNix.LegiTest.VsExtension.Behaviors
