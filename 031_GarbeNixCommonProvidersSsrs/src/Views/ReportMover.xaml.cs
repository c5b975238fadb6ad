/*
 * Hosts the report-moving screen: it opens modal windows when the view model sends messages on
 * this view's token, turns explorer selection changes and refresh clicks into RefreshMessage
 * sends, and widens left-tree selections to whole subtrees. The constructor binds
 * ViewModelInstanceId to the DataContext's InstanceId and then registers three messenger handlers
 * with that value as token. The settings dialog it opens receives the same Guid as its calling id
 * and relays WebserverActionMessage back on it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using Telerik.Windows.Controls;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.Views
{
    /// <summary>
    /// Interaction logic for ReportMover.xaml
    /// </summary>
    public partial class ReportMover : UserControl
    {
        /// <summary>
        /// Set while LeftTreeView_OnSelectionChanged edits LeftTreeView.SelectedItems, because
        /// those edits raise SelectionChanged again; the nested call sees the flag and returns
        /// instead of walking the tree again.
        /// </summary>
        private bool _processingSelectionChanged;

        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";
        /// <summary>
        /// Messenger token for this view, filled by the constructor's binding to InstanceId; every
        /// Register and Send in this class uses it, and both dialogs opened here receive it.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }
        /// <summary>
        /// Identifies the <see cref="ViewModelInstanceId"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(ReportMover));

        public ReportMover()
        {
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            InitializeComponent();
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));

            // The token is read at this moment, so the handlers stay keyed on whatever
            // ViewModelInstanceId holds now; a later change to the property does not re-register
            // them.
            Messenger.Default.Register<GarbeNix.Common.Providers.Ssrs.Messages.ConfigureServersMessage>(this, ViewModelInstanceId, OnConfigureServers);
            Messenger.Default.Register<ErrorEncounteredMessage>(this, ViewModelInstanceId, OnError);
            Messenger.Default.Register<DeployReportsMessage>(this, ViewModelInstanceId, DeployReports);
        }

        private static void OnError(ErrorEncounteredMessage message)
        {
            if (message == null)
            {
                return;
            }

            var viewer = new ErrorMessageViewer();
            viewer.ShowErrorMessage(message);
        }

        private void OnConfigureServers(ConfigureServersMessage message)
        {
            if (message == null)
            {
                return;
            }

            // Copies the profile's ReportWebServices into a new collection, or uses an empty one
            // when the profile has none, so the dialog gets its own collection object.
            var webServers = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices != null ? new ObservableCollection<Webserver>(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices) : new ObservableCollection<Webserver>();
            // ShowDialog blocks until the settings window closes.
            new ReportingWebserverSettings(webServers, ViewModelInstanceId).ShowDialog();
        }

        private void DeployReports(DeployReportsMessage message)
        {
            new ImpactAnalysisView(message.SourceServer, message.TargetServer, message.ReportsToDeploy, message.TargetPath, ViewModelInstanceId).ShowDialog();
        }

        private void LeftTreeView_OnSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            if (_processingSelectionChanged)
            {
                return;
            }

            _processingSelectionChanged = true;
            // Removals go first, then additions, and each walk covers all descendants: adding
            // folder A with report B and subfolder C holding D passes A, B, C and D to
            // SelectedItems.Add.
            ProcessItems(e.RemovedItems.OfType<ReportMetadata>(), metadata =>
            {
                LeftTreeView.SelectedItems.Remove(metadata);
            });

            ProcessItems(e.AddedItems.OfType<ReportMetadata>(), metadata =>
            {
                LeftTreeView.SelectedItems.Add(metadata);
            });

            _processingSelectionChanged = false;
        }

        /// <summary>
        /// Walks each given item and its descendants depth-first with an explicit stack, calling
        /// actionToPerform on an item before pushing its children. An item with an empty
        /// RootFolderPath gets ExtractParentPath(); every child then takes its parent's
        /// RootFolderPath, overwriting its own, so a whole subtree shares the path of the item the
        /// walk started from.
        /// </summary>
        private static void ProcessItems(IEnumerable<ReportMetadata> reportMetadataItems, Action<ReportMetadata> actionToPerform)
        {
            var items = new Stack<ReportMetadata>(reportMetadataItems);
            while (items.Count > 0)
            {
                var item = items.Pop();

                if (string.IsNullOrEmpty(item.RootFolderPath))
                {
                    item.RootFolderPath = item.ExtractParentPath();
                }
                actionToPerform(item);

                foreach (var childItem in item.ChildItems)
                {
                    childItem.RootFolderPath = item.RootFolderPath;
                    items.Push(childItem);
                }
            }
        }

        /// <summary>
        /// Any left-explorer selection change asks for a left-side refresh only, with the database
        /// refresh explicitly off.
        /// </summary>
        private void LeftExplorer_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Messenger.Default.Send(new RefreshMessage
            {
                IsLeftRefreshRequested = true,
                IsDatabaseRefreshRequested = false
            }, ViewModelInstanceId);
        }

        private void RightExplorer_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Messenger.Default.Send(new RefreshMessage
            {
                IsLeftRefreshRequested = false,
                IsRightRefreshRequested = true,
                IsDatabaseRefreshRequested = false
            }, ViewModelInstanceId);
        }

        /// <summary>
        /// Sets only the left flag; the other flags keep RefreshMessage's defaults.
        /// </summary>
        private void RefreshLeft_OnClick(object sender, RoutedEventArgs e)
        {
            Messenger.Default.Send(new RefreshMessage
            {
                IsLeftRefreshRequested = true
            }, ViewModelInstanceId);
        }

        private void RefreshRight_OnClick(object sender, RoutedEventArgs e)
        {
            Messenger.Default.Send(new RefreshMessage
            {
                IsLeftRefreshRequested = false,
                IsRightRefreshRequested = true,
                IsDatabaseRefreshRequested = false
            }, ViewModelInstanceId);
        }

        private void RightTreeView_OnLoaded(object sender, RoutedEventArgs e)
        {
            RightTreeView.ExpandAll();
        }

        /// <summary>
        /// Tells the view model, on this view's token, that the control has loaded.
        /// </summary>
        private void ReportMoverOnLoaded(object sender, RoutedEventArgs e)
        {
            Messenger.Default.Send(new GarbeNix.Common.Messages.LoadedMessage(), ViewModelInstanceId);
        }
    }
}
