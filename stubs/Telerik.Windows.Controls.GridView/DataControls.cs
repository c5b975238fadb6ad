// Stand-ins for the Telerik UI for WPF grid controls, derived from the stock WPF DataGrid:
// DataControl, GridViewDataControl, RadGridView, RadTreeListView (with child table definitions).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.TreeListView;

namespace Telerik.Windows.Controls
{
    /// <summary>A DataGrid whose SelectedItems is an observable collection kept in step with the selection.</summary>
    public class DataControl : DataGrid
    {
        public static readonly new RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent(
            "SelectionChanged", RoutingStrategy.Bubble, typeof(EventHandler<SelectionChangeEventArgs>), typeof(DataControl));

        public static readonly RoutedEvent SelectionChangingEvent = EventManager.RegisterRoutedEvent(
            "SelectionChanging", RoutingStrategy.Bubble, typeof(EventHandler<SelectionChangingEventArgs>), typeof(DataControl));

        private readonly ObservableCollection<object> _selectedItems = new ObservableCollection<object>();
        private bool _syncing;

        public DataControl()
        {
            _selectedItems.CollectionChanged += OnSelectedItemsCollectionChanged;
        }

        public new ObservableCollection<object> SelectedItems { get { return _selectedItems; } }

        public new event EventHandler<SelectionChangeEventArgs> SelectionChanged
        {
            add { AddHandler(SelectionChangedEvent, value); }
            remove { RemoveHandler(SelectionChangedEvent, value); }
        }

        public event EventHandler<SelectionChangingEventArgs> SelectionChanging
        {
            add { AddHandler(SelectionChangingEvent, value); }
            remove { RemoveHandler(SelectionChangingEvent, value); }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            if (_syncing) return;
            var removed = e.RemovedItems.Cast<object>().ToList();
            var added = e.AddedItems.Cast<object>().ToList();
            var changing = new SelectionChangingEventArgs(SelectionChangingEvent, removed, added);
            RaiseEvent(changing);
            _syncing = true;
            try
            {
                if (changing.Cancel)
                {
                    foreach (var item in added) base.SelectedItems.Remove(item);
                    foreach (var item in removed) base.SelectedItems.Add(item);
                    return;
                }
                foreach (var item in removed) _selectedItems.Remove(item);
                foreach (var item in added) if (!_selectedItems.Contains(item)) _selectedItems.Add(item);
            }
            finally
            {
                _syncing = false;
            }
            RaiseEvent(new SelectionChangeEventArgs(SelectionChangedEvent, removed, added));
        }

        private void OnSelectedItemsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_syncing) return;
            _syncing = true;
            try
            {
                if (e.Action == NotifyCollectionChangedAction.Reset)
                {
                    if (SelectionUnit != DataGridSelectionUnit.Cell) UnselectAll();
                    return;
                }
                if (e.OldItems != null) foreach (var item in e.OldItems) base.SelectedItems.Remove(item);
                if (e.NewItems != null && SelectionMode == DataGridSelectionMode.Extended)
                    foreach (var item in e.NewItems) base.SelectedItems.Add(item);
                else if (e.NewItems != null && e.NewItems.Count > 0) SelectedItem = e.NewItems[0];
            }
            finally
            {
                _syncing = false;
            }
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    /// <summary>The common part of RadGridView and RadTreeListView.</summary>
    public class GridViewDataControl : DataControl
    {
        public static readonly DependencyProperty ShowGroupPanelProperty =
            DependencyProperty.Register("ShowGroupPanel", typeof(bool), typeof(GridViewDataControl), new PropertyMetadata(true));

        public static readonly DependencyProperty RowIndicatorVisibilityProperty = DependencyProperty.Register(
            "RowIndicatorVisibility", typeof(Visibility), typeof(GridViewDataControl),
            new PropertyMetadata(Visibility.Visible, (d, e) => ((DataGrid)d).HeadersVisibility = (Visibility)e.NewValue == Visibility.Visible ? DataGridHeadersVisibility.All : DataGridHeadersVisibility.Column));

        public static readonly DependencyProperty CanUserInsertRowsProperty = DependencyProperty.Register(
            "CanUserInsertRows", typeof(bool), typeof(GridViewDataControl),
            new PropertyMetadata(true, (d, e) => ((DataGrid)d).CanUserAddRows = (bool)e.NewValue));

        private readonly ObservableCollection<GridViewCellInfo> _selectedCells = new ObservableCollection<GridViewCellInfo>();

        public GridViewDataControl()
        {
            CanUserAddRows = true;
            base.SelectedCellsChanged += OnBaseSelectedCellsChanged;
            PreparingCellForEdit += OnBasePreparingCellForEdit;
        }

        public bool ShowGroupPanel
        {
            get { return (bool)GetValue(ShowGroupPanelProperty); }
            set { SetValue(ShowGroupPanelProperty, value); }
        }

        public Visibility RowIndicatorVisibility
        {
            get { return (Visibility)GetValue(RowIndicatorVisibilityProperty); }
            set { SetValue(RowIndicatorVisibilityProperty, value); }
        }

        public bool CanUserInsertRows
        {
            get { return (bool)GetValue(CanUserInsertRowsProperty); }
            set { SetValue(CanUserInsertRowsProperty, value); }
        }

        /// <summary>The selected cells (in cell selection), as item/column pairs.</summary>
        public new ObservableCollection<GridViewCellInfo> SelectedCells { get { return _selectedCells; } }

        public new event EventHandler<GridViewSelectedCellsChangedEventArgs> SelectedCellsChanged;
        public event EventHandler<GridViewPreparingCellForEditEventArgs> PreparedCellForEdit;
        public event EventHandler<GridViewDataLoadingEventArgs> DataLoading;
        public event EventHandler DataLoaded;

        protected override void OnItemsSourceChanged(System.Collections.IEnumerable oldValue, System.Collections.IEnumerable newValue)
        {
            var loading = DataLoading;
            if (loading != null) loading(this, new GridViewDataLoadingEventArgs(this));
            base.OnItemsSourceChanged(oldValue, newValue);
            var loaded = DataLoaded;
            if (loaded != null) loaded(this, EventArgs.Empty);
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new GridViewRow();
        }

        /// <summary>Brings the item's row (and the column) into view, then hands the row to the callback.</summary>
        public void ScrollIntoViewAsync(object dataItem, DataGridColumn column, Action<FrameworkElement> scrollFinishedCallback)
        {
            ScrollIntoView(dataItem, column);
            Dispatcher.BeginInvoke(new Action(() =>
            {
                UpdateLayout();
                if (scrollFinishedCallback != null) scrollFinishedCallback(ItemContainerGenerator.ContainerFromItem(dataItem) as FrameworkElement);
            }), System.Windows.Threading.DispatcherPriority.Loaded);
        }

        /// <summary>Adds the given items to the selection.</summary>
        public void Select(System.Collections.IEnumerable items)
        {
            if (items == null) return;
            foreach (var item in items.Cast<object>().ToList()) if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
        }

        /// <summary>Removes the given items from the selection.</summary>
        public void Unselect(System.Collections.IEnumerable items)
        {
            if (items == null) return;
            foreach (var item in items.Cast<object>().ToList()) SelectedItems.Remove(item);
        }

        /// <summary>Writes the rows and columns shown to the stream in the format the options name.</summary>
        public void Export(Stream stream, GridViewExportOptions options)
        {
            GridViewExporter.Export(this, stream, options);
        }

        private void OnBaseSelectedCellsChanged(object sender, SelectedCellsChangedEventArgs e)
        {
            var added = e.AddedCells.Select(c => new GridViewCellInfo(c.Item, c.Column as GridViewColumn)).ToList();
            var removed = e.RemovedCells.Select(c => new GridViewCellInfo(c.Item, c.Column as GridViewColumn)).ToList();
            foreach (var cell in removed) _selectedCells.Remove(cell);
            foreach (var cell in added) if (!_selectedCells.Contains(cell)) _selectedCells.Add(cell);
            var handler = SelectedCellsChanged;
            if (handler != null) handler(this, new GridViewSelectedCellsChangedEventArgs(added, removed));
        }

        private void OnBasePreparingCellForEdit(object sender, DataGridPreparingCellForEditEventArgs e)
        {
            var handler = PreparedCellForEdit;
            if (handler != null) handler(this, new GridViewPreparingCellForEditEventArgs(e.Row as GridViewRowItem, e.Column as GridViewColumn, e.EditingElement));
        }
    }
}

namespace Telerik.Windows.Controls
{
    public class RadGridView : GridViewDataControl
    {
    }

    /// <summary>A grid whose rows expand to the child items named by ChildTableDefinitions.</summary>
    public class RadTreeListView : GridViewDataControl
    {
        public static readonly RoutedEvent RowIsExpandedChangedEvent = EventManager.RegisterRoutedEvent(
            "RowIsExpandedChanged", RoutingStrategy.Bubble, typeof(EventHandler<RowEventArgs>), typeof(RadTreeListView));

        private readonly ObservableCollection<TreeListViewTableDefinition> _childTableDefinitions = new ObservableCollection<TreeListViewTableDefinition>();

        public ObservableCollection<TreeListViewTableDefinition> ChildTableDefinitions { get { return _childTableDefinitions; } }

        public event EventHandler<RowEventArgs> RowIsExpandedChanged
        {
            add { AddHandler(RowIsExpandedChangedEvent, value); }
            remove { RemoveHandler(RowIsExpandedChangedEvent, value); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TreeListViewRow();
        }

        /// <summary>Expands the row that shows the item.</summary>
        public void ExpandHierarchyItem(object item)
        {
            var row = ItemContainerGenerator.ContainerFromItem(item) as GridViewRow;
            if (row != null) row.IsExpanded = true;
        }

        internal void OnRowIsExpandedChanged(GridViewRow row)
        {
            RaiseEvent(new RowEventArgs(row) { RoutedEvent = RowIsExpandedChangedEvent });
        }
    }
}

namespace Telerik.Windows.Controls.TreeListView
{
    /// <summary>Names, through ItemsSource (usually a binding), the child items of each item.</summary>
    public class TreeListViewTableDefinition : FrameworkContentElement
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(object), typeof(TreeListViewTableDefinition), new PropertyMetadata(null));

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }
    }

    public class TreeListViewRow : GridViewRow
    {
    }
}
