// Stand-ins for the Telerik UI for WPF tree view (RadTreeView, RadTreeViewItem and their event arguments),
// derived from the stock TreeView/TreeViewItem.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    public class RadTreeViewItemPreparedEventArgs : RadRoutedEventArgs
    {
        public RadTreeViewItemPreparedEventArgs(RoutedEvent routedEvent, RadTreeViewItem preparedItem) : base(routedEvent)
        {
            PreparedItem = preparedItem;
        }

        public RadTreeViewItem PreparedItem { get; private set; }
    }

    public class RadTreeViewItemEditedEventArgs : RadRoutedEventArgs
    {
        public RadTreeViewItemEditedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source) { }

        public object NewValue { get; set; }
        public object OldValue { get; set; }
    }

    public class RadTreeView : TreeView
    {
        public static readonly new DependencyProperty SelectedItemProperty = DependencyProperty.Register(
            "SelectedItem", typeof(object), typeof(RadTreeView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedItemChanged));

        public static readonly DependencyProperty SelectionModeProperty =
            DependencyProperty.Register("SelectionMode", typeof(SelectionMode), typeof(RadTreeView), new PropertyMetadata(SelectionMode.Single));

        public static readonly DependencyProperty IsEditableProperty =
            DependencyProperty.Register("IsEditable", typeof(bool), typeof(RadTreeView), new PropertyMetadata(false));

        public static readonly DependencyProperty IsLoadOnDemandEnabledProperty =
            DependencyProperty.Register("IsLoadOnDemandEnabled", typeof(bool), typeof(RadTreeView), new PropertyMetadata(false));

        public static readonly RoutedEvent ItemPreparedEvent = EventManager.RegisterRoutedEvent(
            "ItemPrepared", RoutingStrategy.Bubble, typeof(EventHandler<RadTreeViewItemPreparedEventArgs>), typeof(RadTreeView));

        public static readonly RoutedEvent ItemClickEvent = EventManager.RegisterRoutedEvent(
            "ItemClick", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeView));

        public static readonly RoutedEvent PreviewEditStartedEvent = EventManager.RegisterRoutedEvent(
            "PreviewEditStarted", RoutingStrategy.Tunnel, typeof(EventHandler<RadTreeViewItemEditedEventArgs>), typeof(RadTreeView));

        private readonly ObservableCollection<object> _selectedItems = new ObservableCollection<object>();
        private bool _syncing;

        public RadTreeView()
        {
            SelectedItemChanged += (s, e) =>
            {
                if (_syncing) return;
                _syncing = true;
                SetValue(SelectedItemProperty, e.NewValue);
                _syncing = false;
            };
        }

        /// <summary>The selected items (the tree selects one item at a time).</summary>
        public ObservableCollection<object> SelectedItems { get { return _selectedItems; } }

        /// <summary>The scroll viewer of the control's template.</summary>
        public ScrollViewer ScrollViewer { get { return this.ChildrenOfType<ScrollViewer>().FirstOrDefault(); } }

        /// <summary>The container of an item at any depth of the (generated) tree, or null.</summary>
        public RadTreeViewItem ContainerFromItemRecursive(object item)
        {
            return item as RadTreeViewItem ?? FindContainer(this, item) as RadTreeViewItem;
        }

        public void ExpandAll()
        {
            foreach (var item in Items)
            {
                var container = ItemContainerGenerator.ContainerFromItem(item) as RadTreeViewItem;
                if (container != null) container.ExpandAll();
            }
        }

        public new object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public SelectionMode SelectionMode
        {
            get { return (SelectionMode)GetValue(SelectionModeProperty); }
            set { SetValue(SelectionModeProperty, value); }
        }

        public bool IsEditable
        {
            get { return (bool)GetValue(IsEditableProperty); }
            set { SetValue(IsEditableProperty, value); }
        }

        public bool IsLoadOnDemandEnabled
        {
            get { return (bool)GetValue(IsLoadOnDemandEnabledProperty); }
            set { SetValue(IsLoadOnDemandEnabledProperty, value); }
        }

        public event EventHandler<RadTreeViewItemPreparedEventArgs> ItemPrepared
        {
            add { AddHandler(ItemPreparedEvent, value); }
            remove { RemoveHandler(ItemPreparedEvent, value); }
        }

        public event RadRoutedEventHandler ItemClick
        {
            add { AddHandler(ItemClickEvent, value); }
            remove { RemoveHandler(ItemClickEvent, value); }
        }

        public event EventHandler<RadTreeViewItemEditedEventArgs> PreviewEditStarted
        {
            add { AddHandler(PreviewEditStartedEvent, value); }
            remove { RemoveHandler(PreviewEditStartedEvent, value); }
        }

        public event RadRoutedEventHandler Expanded
        {
            add { AddHandler(RadTreeViewItem.ExpandedEvent, value); }
            remove { RemoveHandler(RadTreeViewItem.ExpandedEvent, value); }
        }

        public event RadRoutedEventHandler Collapsed
        {
            add { AddHandler(RadTreeViewItem.CollapsedEvent, value); }
            remove { RemoveHandler(RadTreeViewItem.CollapsedEvent, value); }
        }

        public event RadRoutedEventHandler LoadOnDemand
        {
            add { AddHandler(RadTreeViewItem.LoadOnDemandEvent, value); }
            remove { RemoveHandler(RadTreeViewItem.LoadOnDemandEvent, value); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadTreeViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadTreeViewItem;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            var container = element as RadTreeViewItem;
            if (container == null) return;
            container.IsLoadOnDemandEnabled = IsLoadOnDemandEnabled;
            RaiseEvent(new RadTreeViewItemPreparedEventArgs(ItemPreparedEvent, container));
        }

        private static void OnSelectedItemChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tree = (RadTreeView)d;
            tree._selectedItems.Clear();
            if (e.NewValue != null) tree._selectedItems.Add(e.NewValue);
            if (tree._syncing || e.NewValue == null) return;
            var container = e.NewValue as TreeViewItem ?? FindContainer(tree, e.NewValue);
            if (container != null) container.IsSelected = true;
        }

        private static TreeViewItem FindContainer(ItemsControl parent, object item)
        {
            var direct = parent.ItemContainerGenerator.ContainerFromItem(item) as TreeViewItem;
            if (direct != null) return direct;
            foreach (var child in parent.Items)
            {
                var childContainer = parent.ItemContainerGenerator.ContainerFromItem(child) as TreeViewItem;
                if (childContainer == null) continue;
                var found = FindContainer(childContainer, item);
                if (found != null) return found;
            }
            return null;
        }
    }

    public class RadTreeViewItem : TreeViewItem
    {
        public static readonly new RoutedEvent ExpandedEvent = EventManager.RegisterRoutedEvent(
            "Expanded", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));

        public static readonly new RoutedEvent CollapsedEvent = EventManager.RegisterRoutedEvent(
            "Collapsed", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));

        public static readonly RoutedEvent LoadOnDemandEvent = EventManager.RegisterRoutedEvent(
            "LoadOnDemand", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));

        public static readonly RoutedEvent DoubleClickEvent = EventManager.RegisterRoutedEvent(
            "DoubleClick", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));

        public static readonly DependencyProperty IsLoadOnDemandEnabledProperty =
            DependencyProperty.Register("IsLoadOnDemandEnabled", typeof(bool), typeof(RadTreeViewItem), new PropertyMetadata(false));

        public static readonly DependencyProperty IsInEditModeProperty =
            DependencyProperty.Register("IsInEditMode", typeof(bool), typeof(RadTreeViewItem), new PropertyMetadata(false));

        public static readonly DependencyProperty IsLoadingOnDemandProperty =
            DependencyProperty.Register("IsLoadingOnDemand", typeof(bool), typeof(RadTreeViewItem), new PropertyMetadata(false));

        public bool IsLoadOnDemandEnabled
        {
            get { return (bool)GetValue(IsLoadOnDemandEnabledProperty); }
            set { SetValue(IsLoadOnDemandEnabledProperty, value); }
        }

        public bool IsLoadingOnDemand
        {
            get { return (bool)GetValue(IsLoadingOnDemandProperty); }
            set { SetValue(IsLoadingOnDemandProperty, value); }
        }

        /// <summary>The data item the container shows.</summary>
        public object Item
        {
            get
            {
                var owner = ItemsControl.ItemsControlFromItemContainer(this);
                return owner == null ? DataContext : owner.ItemContainerGenerator.ItemFromContainer(this);
            }
        }

        public RadTreeView ParentTreeView { get { return this.ParentOfType<RadTreeView>(); } }

        public bool IsInEditMode
        {
            get { return (bool)GetValue(IsInEditModeProperty); }
            set { SetValue(IsInEditModeProperty, value); }
        }

        /// <summary>True where the item sits directly under the tree view.</summary>
        public bool IsRootItem { get { return ItemsControl.ItemsControlFromItemContainer(this) is TreeView; } }

        public void ExpandAll()
        {
            IsExpanded = true;
            UpdateLayout();
            foreach (var item in Items)
            {
                var container = ItemContainerGenerator.ContainerFromItem(item) as RadTreeViewItem;
                if (container != null) container.ExpandAll();
            }
        }

        public void CollapseAll()
        {
            foreach (var item in Items)
            {
                var container = ItemContainerGenerator.ContainerFromItem(item) as RadTreeViewItem;
                if (container != null) container.CollapseAll();
            }
            IsExpanded = false;
        }

        public new event RadRoutedEventHandler Expanded
        {
            add { AddHandler(ExpandedEvent, value); }
            remove { RemoveHandler(ExpandedEvent, value); }
        }

        public new event RadRoutedEventHandler Collapsed
        {
            add { AddHandler(CollapsedEvent, value); }
            remove { RemoveHandler(CollapsedEvent, value); }
        }

        public event RadRoutedEventHandler LoadOnDemand
        {
            add { AddHandler(LoadOnDemandEvent, value); }
            remove { RemoveHandler(LoadOnDemandEvent, value); }
        }

        public event RadRoutedEventHandler DoubleClick
        {
            add { AddHandler(DoubleClickEvent, value); }
            remove { RemoveHandler(DoubleClickEvent, value); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadTreeViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadTreeViewItem;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            var tree = ParentTreeView;
            var container = element as RadTreeViewItem;
            if (tree == null || container == null) return;
            container.IsLoadOnDemandEnabled = tree.IsLoadOnDemandEnabled;
            tree.RaiseEvent(new RadTreeViewItemPreparedEventArgs(RadTreeView.ItemPreparedEvent, container));
        }

        protected override void OnExpanded(RoutedEventArgs e)
        {
            base.OnExpanded(e);
            RaiseEvent(new RadRoutedEventArgs(ExpandedEvent, this));
            if (IsLoadOnDemandEnabled && !IsLoadingOnDemand && Items.Count == 0)
            {
                IsLoadingOnDemand = true;
                RaiseEvent(new RadRoutedEventArgs(LoadOnDemandEvent, this));
            }
        }

        protected override void OnCollapsed(RoutedEventArgs e)
        {
            base.OnCollapsed(e);
            RaiseEvent(new RadRoutedEventArgs(CollapsedEvent, this));
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            var tree = ParentTreeView;
            if (tree != null) RaiseEvent(new RadRoutedEventArgs(RadTreeView.ItemClickEvent, this));
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            RaiseEvent(new RadRoutedEventArgs(DoubleClickEvent, this));
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            var tree = ParentTreeView;
            if (e.Key == Key.F2 && tree != null && tree.IsEditable)
            {
                var args = new RadTreeViewItemEditedEventArgs(RadTreeView.PreviewEditStartedEvent, this);
                RaiseEvent(args);
            }
        }
    }
}
