using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Controls.Primitives;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
    /// <summary>
    /// A dialog listing items to pick one from; the choice is in ViewModel.SelectedItem when the dialog
    /// returns true.
    /// </summary>
    public class ItemPickerDialog : Window
    {
        public ItemPickerDialog(Guid token, IList<PickableItem> items, PickableItem selectedItem, string title)
        {
            DataContext = ViewModel = new ItemPickerDialogViewModel(token, new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(this, title), items, selectedItem, title);

            Title = title;
            Width = 420;
            Height = 360;
            ShowInTaskbar = false;

            var root = new DockPanel { Margin = new Thickness(8) };
            var buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0) };
            var ok = new Button { Content = "OK", IsDefault = true, MinWidth = 75 };
            ok.SetBinding(Button.CommandProperty, new Binding("OkCommand"));
            var cancel = new Button { Content = "Cancel", IsCancel = true, MinWidth = 75, Margin = new Thickness(8, 0, 0, 0) };
            cancel.SetBinding(Button.CommandProperty, new Binding("CancelCommand"));
            buttons.Children.Add(ok);
            buttons.Children.Add(cancel);
            DockPanel.SetDock(buttons, Dock.Bottom);
            root.Children.Add(buttons);

            var list = new ListBox { DisplayMemberPath = "ItemText" };
            list.SetBinding(ItemsControl.ItemsSourceProperty, new Binding("Items"));
            list.SetBinding(Selector.SelectedItemProperty, new Binding("SelectedItem") { Mode = BindingMode.TwoWay });
            root.Children.Add(list);
            Content = root;

            ViewModel.PropertyChanged += OnViewModelPropertyChanged;
        }

        public ItemPickerDialogViewModel ViewModel { get; private set; }

        private void OnViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "DialogResult" && ViewModel.DialogResult.HasValue)
            {
                DialogResult = ViewModel.DialogResult;
            }
        }
    }
}
