// Stand-in for Telerik.Windows.DragDrop.Behaviors (Telerik UI for WPF): the list box drag-and-drop behaviour,
// its state, and the data converter/helper that read dragged data.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace Telerik.Windows.DragDrop
{
    internal static class DragDropNamespace
    {
    }
}

namespace Telerik.Windows.DragDrop.Behaviors
{
    public class DragDropState
    {
        public IEnumerable DraggedItems { get; set; }
        public IEnumerable SourceItemsSource { get; set; }
        public IEnumerable DestinationItemsSource { get; set; }
        public bool IsSameControl { get; set; }
        public int InsertIndex { get; set; }
        public DragDropKeyStates KeyStates { get; set; }
    }

    /// <summary>Moves or copies dragged items between the ItemsSource lists of two list boxes.</summary>
    public class ListBoxDragDropBehavior
    {
        public bool AllowReorder { get; set; }
        /// <summary>The type of item the list takes; drops of other items are refused by derived behaviours.</summary>
        public System.Type ItemType { get; set; }


        public virtual bool CanStartDrag(DragDropState state)
        {
            return state != null && state.DraggedItems != null && state.DraggedItems.Cast<object>().Any();
        }

        public virtual bool CanDrop(DragDropState state)
        {
            return state != null && state.DestinationItemsSource is IList && (AllowReorder || !state.IsSameControl);
        }

        public virtual DragDropEffects GetDragDropEffects(DragDropState state)
        {
            if (!CanDrop(state)) return DragDropEffects.None;
            return IsMovingItems(state) ? DragDropEffects.Move : DragDropEffects.Copy;
        }

        public virtual void Drop(DragDropState state)
        {
            var destination = state.DestinationItemsSource as IList;
            if (destination == null) return;
            int index = state.InsertIndex < 0 || state.InsertIndex > destination.Count ? destination.Count : state.InsertIndex;
            foreach (var item in CopyDraggedItems(state))
            {
                destination.Insert(index++, item);
            }
        }

        public virtual void DragDropCompleted(DragDropState state)
        {
            if (state == null || !IsMovingItems(state)) return;
            var source = state.SourceItemsSource as IList;
            if (source == null || state.DraggedItems == null) return;
            foreach (var item in state.DraggedItems.Cast<object>().ToList()) source.Remove(item);
        }

        public virtual void DragDropCanceled(DragDropState state)
        {
        }

        protected virtual bool IsMovingItems(DragDropState state)
        {
            return state != null && (state.KeyStates & DragDropKeyStates.ControlKey) == 0;
        }

        protected virtual IEnumerable<object> CopyDraggedItems(DragDropState state)
        {
            return state.DraggedItems == null ? Enumerable.Empty<object>() : state.DraggedItems.Cast<object>().ToList();
        }
    }

    /// <summary>Turns dragged data into other formats; subclasses name the formats and do the conversion.</summary>
    public abstract class DataConverter
    {
        public abstract string[] GetConvertToFormats();
        public abstract object ConvertTo(object data, string format);
    }

    public static class DataObjectHelper
    {
        /// <summary>Reads the data of the given format (a type's full name) from a drag data object.</summary>
        public static object GetData(object dataObject, Type format, bool autoConvert)
        {
            return GetData(dataObject, format.FullName, autoConvert);
        }

        public static object GetData(object dataObject, string format, bool autoConvert)
        {
            var data = dataObject as IDataObject;
            if (data == null) return null;
            return data.GetDataPresent(format, autoConvert) ? data.GetData(format, autoConvert) : null;
        }
    }
}
