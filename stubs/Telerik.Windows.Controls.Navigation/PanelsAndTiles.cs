// Stand-ins for the Telerik UI for WPF panel bar and tile view (RadPanelBar, RadPanelBarItem, RadTileView,
// RadTileViewItem, TileViewItemState), derived from the stock ItemsControl/HeaderedItemsControl/HeaderedContentControl.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    public class RadPanelBar : Selector
    {
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadPanelBarItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadPanelBarItem;
        }
    }

    public class RadPanelBarItem : HeaderedItemsControl
    {
        public static readonly RoutedEvent ExpandedEvent = EventManager.RegisterRoutedEvent(
            "Expanded", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadPanelBarItem));

        public static readonly RoutedEvent CollapsedEvent = EventManager.RegisterRoutedEvent(
            "Collapsed", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadPanelBarItem));

        public static readonly DependencyProperty IsExpandedProperty = DependencyProperty.Register(
            "IsExpanded", typeof(bool), typeof(RadPanelBarItem),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var item = (RadPanelBarItem)d;
                item.RaiseEvent(new RadRoutedEventArgs((bool)e.NewValue ? ExpandedEvent : CollapsedEvent, item));
            }));

        public bool IsExpanded
        {
            get { return (bool)GetValue(IsExpandedProperty); }
            set { SetValue(IsExpandedProperty, value); }
        }

        public event RadRoutedEventHandler Expanded
        {
            add { AddHandler(ExpandedEvent, value); }
            remove { RemoveHandler(ExpandedEvent, value); }
        }

        public event RadRoutedEventHandler Collapsed
        {
            add { AddHandler(CollapsedEvent, value); }
            remove { RemoveHandler(CollapsedEvent, value); }
        }
    }

    public enum TileViewItemState
    {
        Restored,
        Maximized,
        Minimized
    }

    public class RadTileView : ItemsControl
    {
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadTileViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadTileViewItem;
        }
    }

    public class RadTileViewItem : HeaderedContentControl
    {
        public static readonly RoutedEvent TileStateChangedEvent = EventManager.RegisterRoutedEvent(
            "TileStateChanged", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTileViewItem));

        public static readonly DependencyProperty TileStateProperty = DependencyProperty.Register(
            "TileState", typeof(TileViewItemState), typeof(RadTileViewItem),
            new FrameworkPropertyMetadata(TileViewItemState.Restored, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var item = (RadTileViewItem)d;
                item.RaiseEvent(new RadRoutedEventArgs(TileStateChangedEvent, item));
            }));

        public TileViewItemState TileState
        {
            get { return (TileViewItemState)GetValue(TileStateProperty); }
            set { SetValue(TileStateProperty, value); }
        }

        public event RadRoutedEventHandler TileStateChanged
        {
            add { AddHandler(TileStateChangedEvent, value); }
            remove { RemoveHandler(TileStateChangedEvent, value); }
        }
    }
}
