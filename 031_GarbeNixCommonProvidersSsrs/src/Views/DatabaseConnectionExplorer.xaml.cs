/*
 * Code-behind for a database connection dialog that works with DatabaseConnectionExplorerViewModel
 * through its data context and through the messenger. The constructor binds ViewModelInstanceId to
 * the view model's InstanceId and uses that id as the token for three subscriptions. Error
 * messages open an error viewer, and either completion message closes the window. The event
 * handlers copy the password into the view model and start server or database discovery on the
 * first opening of an empty drop-down.
 */
namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using GalaSoft.MvvmLight.Messaging;
    using GalaSoft.MvvmLight.Threading;
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using ViewModels;
    using Telerik.Windows.Controls;
    using Messages;


    /// <summary>
    /// Interaction logic for DatabaseConnectionExplorer.xaml
    /// </summary>
    public partial class DatabaseConnectionExplorer : Window
    {
        /// <summary>
        /// Binding target for the view model's InstanceId, which scopes this window's messenger
        /// traffic.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(DatabaseConnectionExplorer));

        public DatabaseConnectionExplorer()
        {
            // Only sets a fallback theme when none has been chosen yet.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            InitializeComponent();
            // The binding has to exist before the three registrations below, since each reads
            // ViewModelInstanceId as its token.
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));
            // Errors tagged with this window's id open an ErrorMessageViewer without closing the
            // dialog.
            Messenger.Default.Register<ErrorEncounteredMessage>(this, this.ViewModelInstanceId, this.OnError);
            // Closes the window and drops this one subscription; the other registrations remain.
            Messenger.Default.Register<DatabaseConnectionExplorerMessage>(this, this.ViewModelInstanceId,
                (message) =>
                {
                    Close();
                    Messenger.Default.Unregister<DatabaseConnectionExplorerMessage>(this);
                });
            // Connecting to a server also ends the dialog, in the same way as the handler above.
            Messenger.Default.Register<ConnectToServerMessage>(this, this.ViewModelInstanceId,
               (message) =>
               {
                   Close();
                   Messenger.Default.Unregister<ConnectToServerMessage>(this);
               });
        }

        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }

        /// <summary>
        /// A null message is ignored.
        /// </summary>
        private void OnError(ErrorEncounteredMessage message)
        {
            if (message == null)
            {
                return;
            }
            var view = new ErrorMessageViewer();
            view.ShowErrorMessage(message);
        }
        /// <summary>
        /// PasswordBox.Password is not a dependency property and can't be data-bound, so the value
        /// is copied into the view model on each change.
        /// </summary>
        private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
        {
            DatabaseConnectionExplorerViewModel viewModel = DataContext as DatabaseConnectionExplorerViewModel;
            if (viewModel == null)
            {
                return;
            }

            PasswordBox passwordBox = sender as PasswordBox;
            if (passwordBox == null)
            {
                return;
            }

            viewModel.Password = passwordBox.Password;
        }

        /// <summary>
        /// Lazy loading: databases are discovered only when the list is null or empty. Once it
        /// holds one or more entries, reopening the drop-down starts no new discovery.
        /// </summary>
        private void RadComboBox_DropDownOpened(object sender, EventArgs e)
        {
            DatabaseConnectionExplorerViewModel viewModel = DataContext as DatabaseConnectionExplorerViewModel;
            if (viewModel == null)
            {
                return;
            }

            if (viewModel.Databases == null || viewModel.Databases.Count < 1)
            {
                // CanExecute is checked first, so discovery is skipped while the command is
                // disabled.
                if (viewModel.DiscoverDatabasesCommand.CanExecute(null))
                {
                    viewModel.DiscoverDatabasesCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// Same lazy pattern as the database list, applied to DatabaseServers and
        /// DiscoverServersCommand.
        /// </summary>
        private void ServerDropDown_DropDownOpened(object sender, EventArgs e)
        {
            DatabaseConnectionExplorerViewModel viewModel = DataContext as DatabaseConnectionExplorerViewModel;
            if (viewModel == null)
            {
                return;
            }

            if (viewModel.DatabaseServers == null || viewModel.DatabaseServers.Count < 1)
            {
                if (viewModel.DiscoverServersCommand.CanExecute(null))
                {
                    viewModel.DiscoverServersCommand.Execute(null);
                }
            }
        }
    }
}
