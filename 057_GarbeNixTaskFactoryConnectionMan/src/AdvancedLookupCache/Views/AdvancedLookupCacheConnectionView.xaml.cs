/*
 * Code-behind for the modal dialog that edits the advanced lookup cache connection. The
 * constructor loads the XAML, listens for open-file messages, builds the view model from the
 * connection manager and UI args, and binds it as DataContext. It then feeds the Telerik data
 * filter with the view model's input filter columns and saved filter descriptors. Later changes to
 * those columns rebuild the filter's property definitions while keeping the existing descriptors.
 * Closing through the view model marks the dialog result true, and the closing handler removes the
 * messenger registration.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    using System.Windows;
    using System.Windows.Controls;

    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.ViewModels;
    using GalaSoft.MvvmLight.Messaging;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.Messages;
    using Microsoft.Win32;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using System.Collections.Generic;
    using GarbeNix.TaskFactory.ConnectionManagers.UI;
    using System.Linq;
    using System;
    using Telerik.Windows.Controls.Data.DataFilter;
    using Telerik.Windows.Data;
    using Telerik.Windows.Controls.GridView;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

    /// <summary>
    /// Interaction logic for AdvancedLookupCacheConnectionView.xaml
    /// </summary>
    public partial class AdvancedLookupCacheConnectionView : BaseWindow
    {
        private AdvancedLookupCacheConnectionManagerViewModel _viewModel;
        /// <summary>
        /// True only while the constructor restores the saved filter descriptors.
        /// </summary>
        private bool _isLoading;

        public AdvancedLookupCacheConnectionView(ConnectionManager connectionManager, ConnectionManagerUIArgs connectionUIArg)
        {
            // Runs first so that named elements such as ParametersFilter exist before the lines
            // below use them.
            this.InitComponent();
            Messenger.Default.Register<OpenFileDialogMessage>(this, OnOpenFileDialogMessageReceived);

            // Manager is a static property, so this override reaches every Telerik control in the
            // process, not just this window.
            Telerik.Windows.Controls.LocalizationManager.Manager = new Views.CustomLocalizationManager();

            this._viewModel = new AdvancedLookupCacheConnectionManagerViewModel(connectionManager, new DialogService(), new TelerikToSqlQueryConverter(), connectionUIArg);
            this.DataContext = this._viewModel;
            this._viewModel.RequestClose += (sender, e) => { this.Close(); };
            this._viewModel.InputFilterColumnsChanged += (sender, e) => { this.ViewModel_InputFilterColumnsChanged(); };
            this._isLoading = true;
            // Property definitions are added before the saved descriptors are restored, so
            // restored descriptors can refer to these columns; the change handlers are already
            // attached during that restore, while _isLoading is set.
            this.ParametersFilter.ItemPropertyDefinitions.AddRange(this._viewModel.InputFilterColumns);    
            this.ParametersFilter.FilterDescriptors.CollectionChanged += this.FilterDescriptorsOnCollectionChanged;
            this.ParametersFilter.FilterDescriptors.ItemChanged += FilterDescriptorsOnItemChanged;

            var filterDescriptors = this._viewModel.FilterObjectState;
            if (filterDescriptors != null)
            {
                this.ParametersFilter.FilterDescriptors.AddRange(filterDescriptors);
            }

            this._isLoading = false;

            // Set the window icon.
            try
            {
                // A failed icon lookup is swallowed, so the dialog still opens without an icon.
                this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
                // Icon retrieval failed. Do nothing.
            }
        }

        /// <summary>
        /// Descriptors are copied with ToList before the definitions are cleared, so the restore
        /// works from a separate snapshot rather than the live collection; any failure is reported
        /// in a message box instead of propagating out of the event.
        /// </summary>
        private void ViewModel_InputFilterColumnsChanged()
        {
            try
            {
                // Record current filters.
                var descriptions = this.ParametersFilter.FilterDescriptors.ToList();

                // Input filter columns changed, so refresh the list of available columns.
                this.ParametersFilter.ItemPropertyDefinitions.Clear();
                this.ParametersFilter.ItemPropertyDefinitions.AddRange(this._viewModel.InputFilterColumns);

                // Restore the filters.
                this.ParametersFilter.FilterDescriptors.AddRange(descriptions);
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Error occurred while trying to refresh the input columns.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, null);
            }
        }
        
        /// <summary>
        /// The chosen file becomes the view model's CacheDatabaseFileName; cancelling leaves that
        /// value unchanged.
        /// </summary>
        private void OnOpenFileDialogMessageReceived(OpenFileDialogMessage obj)
        {
            var dialog = new System.Windows.Forms.OpenFileDialog
            {
                InitialDirectory = obj.CurrentLocation,
                Filter = obj.Filter,
                Multiselect = false
            };

            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                this._viewModel.CacheDatabaseFileName = dialog.FileName;
            }
        }

        /// <summary>
        /// DialogResult can be set only on a window opened with ShowDialog, as
        /// AdvancedLookupCacheConnectionUI does; setting it is what makes that call report true.
        /// </summary>
        public void Close()
        {
            DialogResult = true;
            base.Close();
        }

        private void DeleteOutputRowClick(object sender, RoutedEventArgs e)
        {
            var fe = sender as FrameworkElement;
            if (fe == null) return;

            // The clicked row's DataContext identifies the column; any other kind of context
            // passes null on to the view model.
            var col = fe.DataContext as AdvancedLookupColumn;
            this._viewModel.RemoveOuputColumn(col);
        }

        private void DeleteInputParameterRowClick(object sender, RoutedEventArgs e)
        {
            var fe = sender as FrameworkElement;
            if (fe == null) return;

            // Follows the same pattern as the output rows, with the row's InputParameter as the
            // target.
            var param = fe.DataContext as InputParameter;
            this._viewModel.RemoveInputParameter(param);
        }

        /// <summary>
        /// Unregistering pairs with the registration in the constructor; any error is ignored so
        /// closing is never blocked.
        /// </summary>
        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Unregister the Messenger.
                Messenger.Default.Unregister<OpenFileDialogMessage>(this, OnOpenFileDialogMessageReceived);
            }
            catch
            {
                // Unregister failed. Do nothing.
            }
        }

        /// <summary>
        /// Only combo box editors are changed: each one lists the view model's filter parameters,
        /// showing ParameterName and using Value as the selected value.
        /// </summary>
        private void ParametersFilter_EditorCreated(object sender, EditorCreatedEventArgs e)
        {
            Telerik.Windows.Controls.RadComboBox valueEditor = e.Editor as Telerik.Windows.Controls.RadComboBox;

            if (valueEditor != null)
            {
                valueEditor.DisplayMemberPath = "ParameterName";
                valueEditor.SelectedValuePath = "Value";
                valueEditor.ItemsSource = _viewModel.InputParametersForFilter;               
            }
        }

        /// <summary>
        /// Loads the XAML from a relative pack URI whose assembly name includes the version number;
        /// the _contentLoaded guard turns repeat calls into no-ops.
        /// </summary>
        private void InitComponent()
        {
            if (this._contentLoaded)
            {
                return;
            }

            this._contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + TaskFactory.Common.GetVersionNumber() + ".UI;component/advancedlookupcache/views/advancedlookupcacheconnectionview.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }
    }

    /// <summary>
    /// Plain holder that pairs a property name with the DataTemplate to use for it.
    /// </summary>
    public class EditorTemplateRule
    {
        private string propertyName;
        private DataTemplate dataTemplate;
        public string PropertyName
        {
            get { return this.propertyName; }
            set { this.propertyName = value; }
        }
        public DataTemplate DataTemplate
        {
            get { return this.dataTemplate; }
            set { this.dataTemplate = value; }
        }
    }
}
