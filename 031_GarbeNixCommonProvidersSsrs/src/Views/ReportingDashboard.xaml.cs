/*
 * Hosts the reporting dashboard and turns messages from its view model into UI actions.
 * ViewModelInstanceId is bound to the DataContext's InstanceId and used as the Messenger token, so
 * only messages sent with that id reach these handlers. Refresh requests run the view model's
 * RefreshCommand when it allows. Error messages open an ErrorMessageViewer. Settings and
 * database-connection messages open dialogs and refresh when the dialog returns true. Loading the
 * control also refreshes it, and each tile's state change is mirrored into its fluid content.
 */
namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using System;
    using System.CodeDom.Compiler;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Converters;
    using GalaSoft.MvvmLight.Messaging;
    using GalaSoft.MvvmLight.Threading;
    using Messages;
    using Telerik.Windows;
    using Telerik.Windows.Controls;
    using ViewModels;

    /// <summary>
    /// Interaction logic for ReportingDashboard.xaml
    /// </summary>
    public partial class ReportingDashboard : UserControl
    {
        /// <summary>
        /// The view model instance id property name.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";

        /// <summary>
        /// The view model instance id property.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty =
            DependencyProperty.Register("ViewModelInstanceId", typeof(Guid), typeof(ReportingDashboard));

        /// <summary>
        /// Initializes a new instance of the <see cref="ReportingDashboard"/> class.
        /// </summary>
        public ReportingDashboard()
        {
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            this.InitializeComponent();

            this.SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));

            // The token is read once here, just after the binding is set, so the handlers listen
            // on whatever id the binding has produced at this moment. A later change to
            // ViewModelInstanceId does not move these registrations.
            Messenger.Default.Register<ApplicationSettingsMessage>(this, this.ViewModelInstanceId, this.ShowApplicationSettings);
            Messenger.Default.Register<RefreshMessage>(this, this.ViewModelInstanceId, this.Refresh);
            Messenger.Default.Register<DatabaseConnectionExplorerMessage>(this, this.ViewModelInstanceId, this.ShowDatabaseConnectionExplorer);
            Messenger.Default.Register<ErrorEncounteredMessage>(this, this.ViewModelInstanceId, this.OnError);
        }

        /// <summary>
        /// Gets or sets the view model instance id.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return (Guid)this.GetValue(ViewModelInstanceIdProperty); }
            set { this.SetValue(ViewModelInstanceIdProperty, value); }
        }

        private void Refresh(RefreshMessage message)
        {
            var vm = this.DataContext as ReportingDashboardViewModel;

            // This is reached from the messenger, on load, and after a dialog is accepted. A
            // missing view model, or a command that refuses to run, makes it a no-op.
            if (vm == null || !vm.RefreshCommand.CanExecute(null))
            {
                return;
            }

            vm.RefreshCommand.Execute(null);
        }

        private void OnError(ErrorEncounteredMessage message)
        {
            if (message == null)
            {
                return;
            }
            // A new viewer is made for each message, so its IsVisible check never blocks it. If
            // its DataContext is not an ErrorMessageViewerViewModel it shows nothing, and failures
            // while showing it are swallowed.
            var errorMessageViewer = new ErrorMessageViewer();
            errorMessageViewer.ShowErrorMessage(message);
        }

        private void ShowApplicationSettings(ApplicationSettingsMessage message)
        {
            var applicationSettingsView = new ApplicationSettingsView(this.ViewModelInstanceId);
            var dialogResult = applicationSettingsView.ShowDialog();

            // Only an explicit true refreshes the dashboard; false or null leaves it as it is.
            if (dialogResult.HasValue && dialogResult.Value)
            {
                this.Refresh(new RefreshMessage());
            }
        }

        private void ShowDatabaseConnectionExplorer(DatabaseConnectionExplorerMessage message)
        {
            var browser = new DatabaseConnectionExplorer();
            var dialogResult = browser.ShowDialog();

            if (dialogResult.HasValue && dialogResult.Value)
            {
                this.Refresh(new RefreshMessage());
            }
        }

        private void RadTileViewItem_TileStateChanged(object sender, RadRoutedEventArgs e)
        {
            var item = e.Source as RadTileViewItem;

            if (item == null)
            {
                return;
            }

            var frame = item.Content as RadFluidContentControl;

            if (frame == null)
            {
                return;
            }

            // Maximized maps to Large, Minimized to Small, and Restored to Normal; any other tile
            // state leaves the content's state unchanged.
            switch (item.TileState)
            {
                case TileViewItemState.Maximized:
                    frame.State = FluidContentControlState.Large;
                    break;
                case TileViewItemState.Minimized:
                    frame.State = FluidContentControlState.Small;
                    break;
                case TileViewItemState.Restored:
                    frame.State = FluidContentControlState.Normal;
                    break;
            }
        }

        private void ReportingDashboardOnLoaded(object sender, RoutedEventArgs e)
        {
            this.Refresh(new RefreshMessage());
        }
    }
}
