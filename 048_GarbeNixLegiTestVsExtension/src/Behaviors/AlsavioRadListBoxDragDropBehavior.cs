using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using GarbeNix.LegiTest.Contracts.Core;
using Telerik.Windows.DragDrop;
using Telerik.Windows.DragDrop.Behaviors;

namespace GarbeNix.LegiTest.VsExtension.Behaviors
{
    /// <summary>
    /// A custom list box drag/drop behavior for drag dropping some list 
    /// box contents onto something else.
    /// </summary>
    [ComVisible(false)]
    public class AlsavioRadListBoxDragDropBehavior : ListBoxDragDropBehavior
    {
        #region private fields

        /// <summary>
        /// The key is the drag item and the value represents whether the item is designated a move or copy operation.
        /// </summary>
        private static readonly Dictionary<object, bool> IsMoveState = new Dictionary<object, bool>();

        /// <summary>
        /// Lock for IsMoveState.
        /// </summary>
        private static readonly object Lock = new object();

        #endregion

        #region public properties

        /// <summary>
        /// Indicates whether this operation is a copy operation.
        /// </summary>
        protected bool IsCopyOperation { get; set; }

        /// <summary>
        /// Can this element start dragging?
        /// </summary>
        public bool CanStartDragging { get; set; }

        #endregion public properties

        #region ctor

        /// <summary>
        /// Initializes a new instance of the <see cref="AlsavioRadListBoxDragDropBehavior"/> class.
        /// </summary>
        public AlsavioRadListBoxDragDropBehavior()
        {
            CanStartDragging = true;
        } // ctor()

        #endregion

        /// <summary>
        /// Checks if drag is valid for this drag operation.
        /// </summary>
        public override bool CanStartDrag(DragDropState state)
        {
            if (!CanStartDragging || state == null) return false;

            // don't allow drag if anything being edited
            if (state.DraggedItems.OfType<INamedComponent>().Any(x => x.EditingName)) return false;

            // The map is static and shared by all instances, so a behavior on another list can
            // read the mode recorded where the drag began. The lock guards it across those
            // instances.
            lock (Lock)
            {
                var item = state.DraggedItems.OfType<object>().FirstOrDefault();
                if (item != null)
                {
                    // Only the first dragged item is used as the key, so a multi-item drag takes
                    // its mode from that item.
                    IsMoveState[item] = !IsCopyOperation;
                }
            }

            return base.CanStartDrag(state);
        } // CanStartDrag()

        /// <summary>
        /// Removes only the first item, the one key CanStartDrag wrote.
        /// </summary>
        private static void RemoveState(DragDropState state)
        {
            lock (Lock)
            {
                var item = state.DraggedItems.OfType<object>().FirstOrDefault();
                if (item != null)
                {
                    IsMoveState.Remove(item);
                }
            }
        } // RemoveState()

        /// <summary>
        /// Handles removal of state after this operation is done.
        /// </summary>
        /// <param name="state">The state of the drag drop.</param>
        public override void DragDropCompleted(DragDropState state)
        {
            base.DragDropCompleted(state);
            // Clearing on both completion and cancel keeps the static map from holding items after
            // the drag ends.
            RemoveState(state);
        } // DragDropCompleted()

        /// <summary>
        /// Handles removal of state after this operation is done.
        /// </summary>
        /// <param name="state">The state of the drag drop.</param>
        public override void DragDropCanceled(DragDropState state)
        {
            base.DragDropCanceled(state);
            RemoveState(state);
        } // DragDropCanceled()

        /// <summary>
        /// Check if drop is valid for this drop.
        /// </summary>
        public override bool CanDrop(DragDropState state)
        {
            // A copy onto the same control is refused. A move within it is allowed only when
            // AllowReorder is set.
            if (state == null || (!IsMovingItems(state) && state.IsSameControl)) return false;
            if (!AllowReorder && state.IsSameControl) return false;
            return StateMatches(state);
        } // CanDrop()

        private bool StateMatches(DragDropState state)
        {
            // Needs at least one dragged item.
            if (!state.DraggedItems.OfType<object>().Any()) return false;

            var enumerableItemType = typeof(IEnumerable<>).MakeGenericType(ItemType);
            var dragItem = state.DraggedItems.OfType<object>().FirstOrDefault();

            // Only the first item's type is checked against ItemType. Any ITestModifierWizard in
            // the drag also passes, but the destination must still be an IEnumerable of ItemType.
            var dragTypeMatchesDestinationType = ItemType.IsInstanceOfType(dragItem);
            var destinationIsEnumerable = enumerableItemType.IsInstanceOfType(state.DestinationItemsSource);

            var customMatches = state.DraggedItems.OfType<ITestModifierWizard>().Any();

            return (dragTypeMatchesDestinationType || customMatches) && destinationIsEnumerable;
        }

        /// <summary>
        /// Determine the drag/drop effects for the current state.
        /// </summary>
        /// <param name="state">The drag/drop state to check effects for.</param>
        public override DragDropEffects GetDragDropEffects(DragDropState state)
        {
            if (!CanDrop(state)) return DragDropEffects.None;
            // Only reached when the drop is allowed, so None always wins over Copy or Move.
            if (!IsMovingItems(state)) return DragDropEffects.Copy;
            return DragDropEffects.Move;
        } // GetDragDropEffects()

        /// <summary>
        /// Determines whether the operation is copy or move.
        /// </summary>
        protected override bool IsMovingItems(DragDropState state)
        {
            if (state == null) return false;

            lock (Lock)
            {
                var item = state.DraggedItems.OfType<object>().FirstOrDefault();
                if (item != null)
                {
                    bool isMove;
                    // An item with no recorded mode counts as a copy. Only a drag with no items
                    // falls back to move.
                    return IsMoveState.TryGetValue(item, out isMove) && isMove;
                }
                
                // default to moving unless purposely designated as copy
                return true;
            }
        } // IsMovingItems()
    } // AlsavioRadListBoxDragDropBehavior
} // GarbeNix.LegiTest.VsExtension.Behaviors
