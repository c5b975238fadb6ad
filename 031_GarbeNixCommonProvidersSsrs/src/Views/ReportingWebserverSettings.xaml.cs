/*
 * Modal dialog for editing the list of report web servers. It listens on its ViewModelInstanceId,
 * bound from the DataContext's InstanceId: OperationCompleteMessage closes the window, and
 * WebserverActionMessage is re-sent on the calling id passed by the opener. Grid selection is
 * mirrored into SelectedItems, which is bound two-way to the view model's SelectedWebservers; a
 * double-click runs SaveAndConnectCommand, and a newly added web server is scrolled to and opened
 * for editing.
 */
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.ViewModels;
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace GarbeNix.Common.Providers.Ssrs.Views
{
    /// <summary>
    /// Interaction logic for ReportingWebserverSettings.xaml
    /// </summary>
    public partial class ReportingWebserverSettings : Window, INotifyPropertyChanged
    {

        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";

        public ReportingWebserverSettings(ObservableCollection<Webserver> webservers, Guid callingId)
        {
            _callingId = callingId;
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            InitializeComponent();
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));
            SetBinding(SelectedItemsProperty, new Binding("SelectedWebservers") { Mode = BindingMode.TwoWay });
            SetBinding(WebserversProperty, new Binding(nameof(Webservers)) { Mode = BindingMode.TwoWay });
            // Written to the backing field only; neither the Webservers dependency property nor
            // the CollectionChanged subscription in its setter is touched here.
            _webservers = webservers;

            Messenger.Default.Register<OperationCompleteMessage>(this, ViewModelInstanceId, message =>
            {
                Close();
            });
            // Relays the message unchanged from this window's token to the opener's, for example
            // ReportMover's ViewModelInstanceId.
            Messenger.Default.Register<WebserverActionMessage>(this, ViewModelInstanceId, message =>
            {
                Messenger.Default.Send(message, _callingId);
            });
        }

        #region Dependency Properties
        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }
        /// <summary>
        /// Identifies the <see cref="ViewModelInstanceId"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(ReportingWebserverSettings));
        #endregion

        #region Dependency Properties
        /// <summary>
        /// Bound two-way to the view model's SelectedWebservers; the grid handler edits this
        /// collection in place, so the view model sees each add and remove. The setter also raises
        /// PropertyChanged for INotifyPropertyChanged listeners.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> SelectedItems
        {
            get => (ObservableCollection<Webserver>)GetValue(SelectedItemsProperty);
            set
            {
                SetValue(SelectedItemsProperty, value);
                RaisePropertyChanged("SelectedItems");
            }
        }

        /// <summary>
        /// Identifies the <see cref="SelectedItems"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty SelectedItemsProperty = DependencyProperty.Register(nameof(SelectedItems), typeof(ObservableCollection<Webserver>), typeof(ReportingWebserverSettings));

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> Webservers
        {
            get => (ObservableCollection<Webserver>)GetValue(WebserversProperty);
            set
            {
                // Moves the CollectionChanged subscription from the old collection to the new one.
                // WPF bindings write through SetValue and skip this CLR setter, so the swap runs
                // only when code assigns Webservers.
                if (_webservers == value)
                {
                    return;
                }

                if (_webservers != null)
                {
                    _webservers.CollectionChanged -= WebserversOnCollectionChanged;
                }
                _webservers = value;
                if (_webservers != null)
                {
                    _webservers.CollectionChanged += WebserversOnCollectionChanged;
                }

                SetValue(WebserversProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="Webservers"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty WebserversProperty = DependencyProperty.Register(nameof(Webservers), typeof(ObservableCollection<Webserver>), typeof(ReportingWebserverSettings));
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        private ObservableCollection<Webserver> _webservers;

        /// <summary>
        /// Token of the window that opened this dialog; WebserverActionMessage is forwarded to it.
        /// </summary>
        private Guid _callingId;

        public void CloseButtonClick(object sender, RoutedEventArgs e)
        {
            // DialogResult may only be set on a window opened with ShowDialog, as ReportMover
            // does; WPF throws otherwise.
            DialogResult = false;
            Close();
        }

        private void RadGridViewSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            // Nothing is mirrored when the event args or SelectedItems are missing, for example
            // before the binding has supplied a collection.
            if (e?.RemovedItems == null || e.AddedItems == null || SelectedItems == null)
            {
                return;
            }

            // Removals are applied before additions, so an item reported in both lists ends up
            // selected.
            foreach (var item in e.RemovedItems.OfType<Webserver>())
            {
                SelectedItems.Remove(item);
            }

            foreach (var item in e.AddedItems.OfType<Webserver>())
            {
                SelectedItems.Add(item);
            }
        }

        private void RaisePropertyChanged(string propertyName)
        {
            // A blank name is sent as null, which WPF listeners treat as all properties changed.
            var changedArgs = string.IsNullOrWhiteSpace(propertyName) ? new PropertyChangedEventArgs(null) : new PropertyChangedEventArgs(propertyName);
            PropertyChanged?.Invoke(this, changedArgs);
        }

        private void WebserversGvMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // The double-click does nothing unless a row is selected, the DataContext is the
            // settings view model and SaveAndConnectCommand can execute.
            if (!(sender is FrameworkElement))
            {
                return;
            }

            if (WebserversGv.SelectedItem == null)
            {
                return;
            }

            var context = DataContext as ReportingWebserverSettingsViewModel;
            if (context == null)
            {
                return;
            }
            
            if (context.SaveAndConnectCommand == null || !context.SaveAndConnectCommand.CanExecute(null))
            {
                return;
            }

            context.SaveAndConnectCommand.Execute(null);
        }

        private void WebserversOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Removals and resets carry no NewItems and are ignored; of several added items, only
            // the first is handled.
            if (e.NewItems == null || e.NewItems.Count == 0)
            {
                return;
            }

            // Scrolls the new item into view at column index 1, then focuses that row's second
            // cell and starts editing it, so a newly added web server opens straight into edit
            // mode.
            WebserversGv.ScrollIntoViewAsync(e.NewItems[0], WebserversGv.Columns[1], f =>
            {
                var row = f as GridViewRow;
                if (row == null)
                {
                    return;
                }

                var cell = (GridViewCell) row.Cells[1];
                cell.Focus();
                cell.BeginEdit();
            });
        }
    }
}
