// Stand-in for the event arguments of the Telerik UI for WPF grid controls (RadGridView, RadTreeListView).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using Telerik.Windows;
using Telerik.Windows.Controls.GridView;

namespace Telerik.Windows.Controls
{
    public class SelectionChangeEventArgs : RadRoutedEventArgs
    {
        public SelectionChangeEventArgs(RoutedEvent routedEvent, IList<object> removedItems, IList<object> addedItems)
            : base(routedEvent)
        {
            RemovedItems = removedItems ?? new List<object>();
            AddedItems = addedItems ?? new List<object>();
        }

        public IList<object> AddedItems { get; private set; }
        public IList<object> RemovedItems { get; private set; }
    }

    public class SelectionChangingEventArgs : SelectionChangeEventArgs
    {
        public SelectionChangingEventArgs(RoutedEvent routedEvent, IList<object> removedItems, IList<object> addedItems)
            : base(routedEvent, removedItems, addedItems)
        {
        }

        public bool Cancel { get; set; }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class RowEventArgs : RadRoutedEventArgs
    {
        public RowEventArgs(GridViewRowItem row)
        {
            Row = row;
        }

        public GridViewRowItem Row { get; private set; }
    }

    public class GridViewDataLoadingEventArgs : EventArgs
    {
        public GridViewDataLoadingEventArgs(GridViewDataControl dataControl)
        {
            DataControl = dataControl;
        }

        public GridViewDataControl DataControl { get; private set; }
        public bool Cancel { get; set; }
    }

    public class GridViewPreparingCellForEditEventArgs : EventArgs
    {
        public GridViewPreparingCellForEditEventArgs(GridViewRowItem row, GridViewColumn column, FrameworkElement editingElement)
        {
            Row = row;
            Column = column;
            EditingElement = editingElement;
        }

        public GridViewRowItem Row { get; private set; }
        public GridViewColumn Column { get; private set; }
        public FrameworkElement EditingElement { get; private set; }
    }

    public class GridViewSelectedCellsChangedEventArgs : EventArgs
    {
        public GridViewSelectedCellsChangedEventArgs(IList<GridViewCellInfo> addedCells, IList<GridViewCellInfo> removedCells)
        {
            AddedCells = addedCells;
            RemovedCells = removedCells;
        }

        public IList<GridViewCellInfo> AddedCells { get; private set; }
        public IList<GridViewCellInfo> RemovedCells { get; private set; }
    }
}
