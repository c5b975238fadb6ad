/*
 * Code-behind for the WPF window that edits an advanced lookup cache connection. It builds the
 * view model from the connection manager and UI args, binds it as DataContext, and mirrors the
 * Telerik data filter control into it. Each filter edit is passed to the view model as saved
 * descriptor state plus a criteria string; the _isLoading flag suppresses this while saved
 * descriptors are restored in the constructor. Open-file requests arrive from the view model
 * through the MVVM Light messenger, which is registered in the constructor and unregistered on
 * closing. The chosen path is written back to the view model.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Data.DataFilter;
using Telerik.Windows.Data;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    public partial class AdvancedLookupCacheConnectionView : BaseWindow
    {
        private AdvancedLookupCacheConnectionManagerViewModel _viewModel;
        /// <summary>
        /// True only while the constructor restores saved filter descriptors, so the change
        /// handlers ignore that restore.
        /// </summary>
        private bool _isLoading;

        public AdvancedLookupCacheConnectionView(ConnectionManager connectionManager,
            Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs connectionUIArg)
        {
            // Must run first: named elements such as ParametersFilter exist only after the layout
            // is loaded.
            InitComponent();
            //need to register for messages to show the file dialog from the VM first so there isn't a cross thread exception.
            GalaSoft.MvvmLight.Messaging.Messenger.Default.Register
                <Messages.OpenFileDialogMessage>(this, OnOpenFileDialogMessageReceived);
            //override the telerik localization manager to control the messages in the radgrid control.
            LocalizationManager.Manager = new CustomLocalizationManager();
            //initialize the view model.
            _viewModel = new AdvancedLookupCacheConnectionManagerViewModel(connectionManager, new DialogService(),
                new QueryConverters.TelerikToSqlQueryConverter(),
                connectionUIArg);

            DataContext = _viewModel;

            //This is how we will close the window.
            _viewModel.RequestClose += (sender, e) => Close();
            // When the view model's input columns change, the filter's property definitions are
            // rebuilt.
            _viewModel.InputFilterColumnsChanged += (sender, e) => ViewModel_InputFilterColumnsChanged();

            //need to add in the saved state here.
            _isLoading = true;
            // Property definitions are added before the saved descriptors, so restored descriptors
            // refer to members the filter already knows. The handlers are attached before the
            // restore, but _isLoading mutes them.
            ParametersFilter.ItemPropertyDefinitions.AddRange(_viewModel.InputFilterColumns);
            ParametersFilter.FilterDescriptors.CollectionChanged += FilterDescriptorsOnCollectionChanged;
            ParametersFilter.FilterDescriptors.ItemChanged += FilterDescriptorsOnItemChanged;
            var currentFilterColumns = _viewModel.FilterObjectState;
            if (currentFilterColumns != null)
                ParametersFilter.FilterDescriptors.AddRange(currentFilterColumns);
            _isLoading = false;

            try
            {
                // A failure to load the icon is ignored and the window keeps its default icon.
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch { }
        }

        private void ViewModel_InputFilterColumnsChanged()
        {
            try
            {
                // The current descriptors are copied to a list first, so they can be added back
                // after the property definitions are replaced.
                var existingFilters = ParametersFilter.FilterDescriptors.ToList();
                ParametersFilter.ItemPropertyDefinitions.Clear();
                ParametersFilter.ItemPropertyDefinitions.AddRange(_viewModel.InputFilterColumns);
                // Re-adding the descriptors raises CollectionChanged, which pushes the filter
                // state and criteria to the view model again.
                ParametersFilter.FilterDescriptors.AddRange(existingFilters);
            }
            catch (Exception ex)
            {
                // Errors are shown in a message box rather than thrown out of the event.
                ErrorReporting.MessageHandler.ShowMessage(ex.Message, "Error occurred while trying to refresh the input columns.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
            
        }

        private void OnOpenFileDialogMessageReceived(Messages.OpenFileDialogMessage obj)
        {
            var openFileDialog = new System.Windows.Forms.OpenFileDialog()
            {
                InitialDirectory= obj.CurrentLocation,
                Filter=obj.Filter,
                Multiselect=false
            };

            // The dialog is modal. Cancelling leaves the cache file name unchanged.
            if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                _viewModel.CacheDatabaseFileName = openFileDialog.FileName;
            }
        }

        /// <summary>
        /// Hides Window.Close, so every close through this method, including the view model's
        /// RequestClose, reports a DialogResult of true. WPF throws InvalidOperationException when
        /// DialogResult is set on a window not shown with ShowDialog.
        /// </summary>
        public void Close()
        {
            DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Deletes the output row click.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs" /> instance containing the event data.</param>
        private void DeleteOutputRowClick(object sender, RoutedEventArgs e)
        {
            var currentButton = sender as FrameworkElement;
            if (currentButton == null) return;
            // The button's DataContext is its grid row. If it is not a column, null is passed on
            // to the view model.
            var row = currentButton.DataContext as Model.AdvancedLookupColumn;
            _viewModel.RemoveOuputColumn(row);
        }

        /// <summary>
        /// Deletes the input parameter row click.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void DeleteInputParameterRowClick(object sender, RoutedEventArgs e)
        {
            var currentButton = sender as FrameworkElement;
            if (currentButton == null) return;
            var row = currentButton.DataContext as Model.InputParameter;
            _viewModel.RemoveInputParameter(row);
        }

        private void BaseWindow_Closing(object sender, CancelEventArgs e)
        {
            try
            {
                GalaSoft.MvvmLight.Messaging.Messenger.Default.Unregister<Messages.OpenFileDialogMessage>(this,
                OnOpenFileDialogMessageReceived);
            }
            catch { /*Do Nothing swallow the double unregister issue.*/ }
        }

        /// <summary>
        /// Only combo box editors are changed: they list the view model's input parameters, show
        /// ParameterName and use Value as the selected value.
        /// </summary>
        private void ParametersFilter_EditorCreated(object sender, EditorCreatedEventArgs e)
        {
            var combo = e.Editor as RadComboBox;
            if (combo != null)
            {
                combo.DisplayMemberPath = "ParameterName";
                combo.SelectedValuePath = "Value";
                combo.ItemsSource = _viewModel.InputParametersForFilter;
            }
        }

        private void FilterDescriptorsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            UpdateFilterFromDescriptors();
        }

        private void FilterDescriptorsOnItemChanged(object sender, ItemChangedEventArgs<IFilterDescriptor> e)
        {
            UpdateFilterFromDescriptors();
        }

        /// <summary>
        /// Hands the edited filter to the view model: the descriptors as the saved filter state, and
        /// their text ("(Member Operator Value)" joined by AND/OR) as the criteria its query
        /// converter turns into SQL. Descriptors restored while loading change nothing.
        /// </summary>
        private void UpdateFilterFromDescriptors()
        {
            if (_isLoading)
                return;

            _viewModel.FilterObjectState = ParametersFilter.FilterDescriptors;
            _viewModel.FilterCriteria = GetCriteriaText(ParametersFilter.FilterDescriptors, ParametersFilter.FilterDescriptors.LogicalOperator);
        }

        /// <summary>
        /// Works recursively: composites are wrapped in parentheses and joined by their own
        /// operator. For example, Name IsEqualTo x AND (B OR C) yields "(Name IsEqualTo x) AND ((B
        /// ...) OR (C ...))".
        /// </summary>
        private static string GetCriteriaText(IEnumerable<IFilterDescriptor> descriptors, FilterCompositionLogicalOperator logicalOperator)
        {
            var parts = new List<string>();
            foreach (var descriptor in descriptors)
            {
                var composite = descriptor as CompositeFilterDescriptor;
                var single = descriptor as FilterDescriptor;
                if (composite != null)
                {
                    var text = GetCriteriaText(composite.FilterDescriptors, composite.LogicalOperator);
                    if (!string.IsNullOrEmpty(text))
                        parts.Add("(" + text + ")");
                }
                else if (single != null && !string.IsNullOrEmpty(single.Member))
                {
                    // An unset or null value becomes empty text, as in "(Name IsEqualTo )". Other
                    // values use ToString and are not quoted. The operator is written by its enum
                    // name.
                    var value = single.Value == FilterDescriptor.UnsetValue || single.Value == null ? string.Empty : single.Value.ToString();
                    parts.Add("(" + single.Member + " " + single.Operator + " " + value + ")");
                }
            }

            return string.Join(logicalOperator == FilterCompositionLogicalOperator.Or ? " OR " : " AND ", parts);
        }

        /// <summary>
        /// Loads the compiled layout from the versioned assembly.
        /// </summary>
        private void InitComponent()
        {
            // The flag stops a second load of the layout into the same window.
            if (_contentLoaded) return;
            _contentLoaded = true;
            // The pack URI names the UI assembly with the version string appended, so the XAML is
            // loaded from that versioned assembly.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/advancedlookupcache/views/advancedlookupcacheconnectionview.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
