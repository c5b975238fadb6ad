namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Data;
    using Converters;
    using GarbeNix.UI.Sql.Converters;
    using GalaSoft.MvvmLight.Messaging;
    using GalaSoft.MvvmLight.Threading;
    using Messages;
    using Models;
    using Telerik.Windows.Controls;

    /// <summary>
    /// Interaction logic for ImpactAnalysisView.xaml
    /// </summary>
    public partial class ImpactAnalysisView : Window
    {
        /// <summary>
        /// The view model instance id property name.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";

        /// <summary>
        /// Channel token used to pass the finished message back to whoever opened this window.
        /// </summary>
        private readonly Guid _callingId;

        /// <summary>
        /// The view model instance id property.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty =
            DependencyProperty.Register("ViewModelInstanceId", typeof(Guid), typeof(ImpactAnalysisView));

        /// <summary>
        /// The target server property.
        /// </summary>
        public static readonly DependencyProperty TargetServerProperty =
            DependencyProperty.Register("TargetServer", typeof(Uri), typeof(ImpactAnalysisView));

        /// <summary>
        /// The source server property.
        /// </summary>
        public static readonly DependencyProperty SourceServerProperty =
            DependencyProperty.Register("SourceServer", typeof(Uri), typeof(ImpactAnalysisView));

        /// <summary>
        /// The reports to move property.
        /// </summary>
        public static readonly DependencyProperty ReportsToMoveProperty =
            DependencyProperty.Register("ReportsToMove", typeof(IEnumerable<ReportMetadata>), typeof(ImpactAnalysisView));

        /// <summary>
        /// The target folder property.
        /// </summary>
        public static readonly DependencyProperty TargetFolderProperty =
            DependencyProperty.Register("TargetFolder", typeof(string), typeof(ImpactAnalysisView));

        /// <summary>
        /// Initializes a new instance of the <see cref="ImpactAnalysisView"/> class.
        /// </summary>
        /// <param name="sourceServer">The source server.</param>
        /// <param name="targetServer">The target server.</param>
        /// <param name="reportsToMove">The reports to move.</param>
        /// <param name="targetFolder">The target folder.</param>
        /// <param name="callingId">The calling id.</param>
        public ImpactAnalysisView(Uri sourceServer, Uri targetServer, IEnumerable<ReportMetadata> reportsToMove, string targetFolder, Guid callingId)
        {
            // Stored before anything else, so FinishProcessing can route its reply even if later
            // set-up fails.
            _callingId = callingId;
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            this.InitializeComponent();

            this.Icon = ResourceImageHelper.GetImageSource("ReportDashboard48x48.png");

            // One-way binding, so the view model's InstanceId supplies the token for all messages
            // to and from this window.
            this.SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));

            this.SetBinding(TargetServerProperty, new Binding("TargetServer") { Mode = BindingMode.TwoWay });
            this.SetBinding(SourceServerProperty, new Binding("SourceServer") { Mode = BindingMode.TwoWay });
            this.SetBinding(ReportsToMoveProperty, new Binding("ReportsToMove") { Mode = BindingMode.TwoWay });
            this.SetBinding(TargetFolderProperty, new Binding("TargetFolder") { Mode = BindingMode.TwoWay });

            // These assignments happen after the two-way bindings exist, so the constructor
            // arguments are pushed into the view model. Set before the bindings, they would be
            // replaced by the view model's values when the bindings attach.
            this.SourceServer = sourceServer;
            this.TargetServer = targetServer;
            this.ReportsToMove = reportsToMove;
            this.TargetFolder = targetFolder;

            // The token is read once, here. If the DataContext is not in place by now, it is an
            // empty Guid and the window listens on the wrong channel.
            Messenger.Default.Register<FinishedProcessingMessage>(this, this.ViewModelInstanceId, this.FinishProcessing);
        }

        /// <summary>
        /// Gets or sets the source server.
        /// </summary>
        public Uri SourceServer
        {
            get { return (Uri)this.GetValue(SourceServerProperty); }
            set { this.SetValue(SourceServerProperty, value); }
        }

        /// <summary>
        /// Gets or sets the target server.
        /// </summary>
        public Uri TargetServer
        {
            get { return (Uri)this.GetValue(TargetServerProperty); }
            set { this.SetValue(TargetServerProperty, value); }
        }

        /// <summary>
        /// Gets or sets the reports to move.
        /// </summary>
        public IEnumerable<ReportMetadata> ReportsToMove
        {
            get { return (IEnumerable<ReportMetadata>)this.GetValue(ReportsToMoveProperty); }
            set { this.SetValue(ReportsToMoveProperty, value); }
        }

        /// <summary>
        /// Gets or sets the target folder.
        /// </summary>
        public string TargetFolder
        {
            get { return (string)this.GetValue(TargetFolderProperty); }
            set { this.SetValue(TargetFolderProperty, value); }
        }

        /// <summary>
        /// Gets or sets the view model instance id.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return (Guid)this.GetValue(ViewModelInstanceIdProperty); }
            set { this.SetValue(ViewModelInstanceIdProperty, value); }
        }

        /// <summary>
        /// Closes first, then forwards the same message to the caller's channel, so the caller sees
        /// the result only after this window is gone.
        /// </summary>
        private void FinishProcessing(FinishedProcessingMessage message)
        {
            this.Close();
            Messenger.Default.Send(message, this._callingId);
        }

        private void ImpactAnalysisView_OnLoaded(object sender, RoutedEventArgs e)
        {
            // Tells the view model on its own instance channel that the view has loaded.
            Messenger.Default.Send(new Common.Messages.LoadedMessage(), this.ViewModelInstanceId);
        }

        private void ImpactAnalysisView_OnUnloaded(object sender, RoutedEventArgs e)
        {
            Messenger.Default.Send(new Common.Messages.UnloadedMessage(), this.ViewModelInstanceId);
        }
    }
}
