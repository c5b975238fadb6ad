// Stand-ins for the Telerik UI for WPF context menu (RadContextMenu, with the attached RadContextMenu.ContextMenu
// property, RadMenuItem, RadMenuSeparatorItem), derived from the stock ContextMenu/MenuItem/Separator.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    public class RadContextMenu : ContextMenu
    {
        public static readonly DependencyProperty ContextMenuProperty = DependencyProperty.RegisterAttached(
            "ContextMenu", typeof(RadContextMenu), typeof(RadContextMenu), new PropertyMetadata(null, OnContextMenuChanged));

        public static readonly RoutedEvent ItemClickEvent = EventManager.RegisterRoutedEvent(
            "ItemClick", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadContextMenu));

        public static readonly RoutedEvent OpeningEvent = EventManager.RegisterRoutedEvent(
            "Opening", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadContextMenu));

        private DependencyObject _clickedElement;

        public static RadContextMenu GetContextMenu(DependencyObject element)
        {
            return (RadContextMenu)element.GetValue(ContextMenuProperty);
        }

        public static void SetContextMenu(DependencyObject element, RadContextMenu value)
        {
            element.SetValue(ContextMenuProperty, value);
        }

        /// <summary>The element the menu is attached to.</summary>
        public UIElement UIElement { get; private set; }

        public event RadRoutedEventHandler ItemClick
        {
            add { AddHandler(ItemClickEvent, value); }
            remove { RemoveHandler(ItemClickEvent, value); }
        }

        public event RadRoutedEventHandler Opening
        {
            add { AddHandler(OpeningEvent, value); }
            remove { RemoveHandler(OpeningEvent, value); }
        }

        /// <summary>The nearest T at or above the element the mouse was over when the menu opened.</summary>
        public T GetClickedElement<T>() where T : FrameworkElement
        {
            var current = _clickedElement;
            while (current != null)
            {
                var match = current as T;
                if (match != null) return match;
                current = GetParent(current);
            }
            return null;
        }

        private static DependencyObject GetParent(DependencyObject element)
        {
            DependencyObject parent = element is System.Windows.Media.Visual ? System.Windows.Media.VisualTreeHelper.GetParent(element) : null;
            var frameworkElement = element as FrameworkElement;
            if (parent == null && frameworkElement != null) parent = frameworkElement.Parent;
            var contentElement = element as FrameworkContentElement;
            if (parent == null && contentElement != null) parent = contentElement.Parent;
            return parent;
        }

        private static void OnContextMenuChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var element = d as FrameworkElement;
            var menu = e.NewValue as RadContextMenu;
            if (element == null) return;
            element.ContextMenu = menu;
            if (menu == null) return;
            menu.UIElement = element;
            element.ContextMenuOpening += (s, args) =>
            {
                menu.UIElement = element;
                menu._clickedElement = Mouse.DirectlyOver as DependencyObject ?? args.OriginalSource as DependencyObject;
                var opening = new RadRoutedEventArgs(OpeningEvent, menu);
                menu.RaiseEvent(opening);
                if (opening.Handled) args.Handled = true;
            };
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadMenuItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadMenuItem || item is Separator;
        }
    }

    public class RadMenuItem : MenuItem
    {
        public static readonly new RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent(
            "Click", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadMenuItem));

        public new event RadRoutedEventHandler Click
        {
            add { AddHandler(ClickEvent, value); }
            remove { RemoveHandler(ClickEvent, value); }
        }

        /// <summary>The menu (RadContextMenu or other ItemsControl) at the top of this item's parents.</summary>
        public ItemsControl Menu
        {
            get
            {
                ItemsControl current = ItemsControl.ItemsControlFromItemContainer(this);
                while (current is MenuItem)
                {
                    current = ItemsControl.ItemsControlFromItemContainer(current);
                }
                return current;
            }
        }

        protected override void OnClick()
        {
            base.OnClick();
            RaiseEvent(new RadRoutedEventArgs(ClickEvent, this));
            var menu = Menu as RadContextMenu;
            if (menu != null) menu.RaiseEvent(new RadRoutedEventArgs(RadContextMenu.ItemClickEvent, this));
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadMenuItem();
        }
    }

    public class RadMenuSeparatorItem : Separator
    {
    }
}
