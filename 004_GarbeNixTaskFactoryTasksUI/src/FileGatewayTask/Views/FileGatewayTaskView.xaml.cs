/*
 * Hosts the WPF editor for the file gateway task, which has two filter controls: one for rules on
 * file properties and one for rules on rows. The constructor loads the XAML and builds a
 * FileGatewayTaskViewModel from the task host. It then fills each filter with the view model's
 * property definitions and saved rules and wires up the change handlers. While _isLoading is set,
 * restoring the saved rules writes nothing back. After that, any added, removed or edited rule
 * replaces the matching rule set on the view model. The view model can close the window, and it
 * can report changed columns, which rebuilds the row filter.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.FileGateway.ViewModels;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;
using GarbeNix.TaskFactory.Tasks.UI.TFControls;
using GarbeNix.TaskFactory.Tasks.UI.TFControls.ViewModels;
using Telerik.Windows.Controls.Data.DataFilter;

namespace GarbeNix.TaskFactory.Tasks.UI.FileGatewayTask.Views
{
    /// <summary>
    /// Interaction logic for FileGatewayTaskView.xaml
    /// </summary>
    public partial class FileGatewayTaskView : BaseWindow
    {
        #region Private

        /// <summary>
        /// True only while the constructor restores saved rules. The four change handlers check it,
        /// so restoring does not write the same rules back to the view model.
        /// </summary>
        private bool _isLoading;
        private FileGatewayTaskViewModel _viewModel;

        #endregion

        #region FileGatewayTaskView

        /// <summary>
        /// InitComponent runs first so that the named controls from the XAML exist before they are
        /// filled and subscribed.
        /// </summary>
        public FileGatewayTaskView(TaskHost taskHost, Connections connections,
            IDtsConnectionService connectionService)
        {
            InitComponent();
            var dialogService = new DialogService();
            _viewModel = new FileGatewayTaskViewModel(taskHost, dialogService);
            // The view model closes the window through RequestClose, which ends the modal
            // ShowDialog call in FileGatewayTaskUI.GetView.
            _viewModel.RequestClose += Close;
            _viewModel.ColumnsChanged += ColumnsChanged;
            DataContext = _viewModel;

            _isLoading = true;

            // These definitions are added before the CollectionChanging handler is attached, so
            // its cancel rule does not apply to them.
            FilePropertiesValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.FilePropertiesFilters);

            // This thing is Telerik's own workaround patch which will be addressed in their next release (v 2015.3.932)
            // More here: http://www.telerik.com/forums/itempropertydefinitions-and-itemproperties-do-not-share-item-source
            FilePropertiesValidationRulesFilter.ItemPropertyDefinitions.CollectionChanging +=
                ItemPropertyDefinitionsOnCollectionChanging;

            FilePropertiesValidationRulesFilter.FilterDescriptors.CollectionChanged += FileFiltersOnCollectionChanged;
            FilePropertiesValidationRulesFilter.FilterDescriptors.ItemChanged += FilePropertiesFilterOnItemChanged;
            if (_viewModel.FilePropertiesValidationRules != null)
            {
                FilePropertiesValidationRulesFilter.FilterDescriptors.AddRange(_viewModel.FilePropertiesValidationRules);
                // The saved rule set's logical operator is copied too, so the restored rules
                // combine the same way as when they were saved.
                FilePropertiesValidationRulesFilter.FilterDescriptors.LogicalOperator =
                    _viewModel.FilePropertiesValidationRules.LogicalOperator;
            }

            // Row rules are built on the view model's column definitions, again added before the
            // cancelling CollectionChanging handler is attached.
            RowValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.ColumnFilters);
            RowValidationRulesFilter.FilterDescriptors.CollectionChanged += RowValidationFiltersOnCollectionChanged;
            RowValidationRulesFilter.ItemPropertyDefinitions.CollectionChanging +=
                ItemPropertyDefinitionsOnCollectionChanging_1;
            RowValidationRulesFilter.FilterDescriptors.ItemChanged += RowValidationRulesFilterOnItemChanged;

            if (_viewModel.RowValidationRules != null)
            {
                RowValidationRulesFilter.FilterDescriptors.AddRange(_viewModel.RowValidationRules);
                RowValidationRulesFilter.FilterDescriptors.LogicalOperator =
                    _viewModel.RowValidationRules.LogicalOperator;
            }

            // From here on, every change in either filter is written to the view model.
            _isLoading = false;

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "filegatewaytask";
            TfFooterControl.DataContext = new FooterControlViewModel(this);
            // A failure to load the window icon is discarded and the window keeps its default
            // icon; the header image below has no such guard.
            try
            {
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.FileGateway.ico");
            }
            catch (Exception)
            {
            }
            TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources(
                "GarbeNix.TaskFactory.Tasks.UI.Resources.FileGateway_50.png");
        }


        /// <summary>
        /// Cancels only an Add whose definition has a ComponentType set; definitions without one,
        /// and all other actions, pass through.
        /// </summary>
        private void ItemPropertyDefinitionsOnCollectionChanging_1(object sender,
            Telerik.Windows.Data.CollectionChangingEventArgs collectionChangingEventArgs)
        {
            if (
                collectionChangingEventArgs.Action == System.ComponentModel.CollectionChangeAction.Add &&
                ((ItemPropertyDefinition) collectionChangingEventArgs.Item).ComponentType != null)
            {
                collectionChangingEventArgs.Cancel = true;
            }
        }

        /// <summary>
        /// Applies the same cancel rule to the file properties filter.
        /// </summary>
        private void ItemPropertyDefinitionsOnCollectionChanging(object sender,
            Telerik.Windows.Data.CollectionChangingEventArgs collectionChangingEventArgs)
        {
            if (
                collectionChangingEventArgs.Action == System.ComponentModel.CollectionChangeAction.Add &&
                ((ItemPropertyDefinition) collectionChangingEventArgs.Item).ComponentType != null)
            {
                collectionChangingEventArgs.Cancel = true;
            }
        }

        /// <summary>
        /// Runs when the view model reports new columns: it keeps the current row rules, replaces
        /// the definitions with the new column list and adds the rules back. Because _isLoading is
        /// false here, re-adding the rules fires the change handler and writes them to the view
        /// model. Any exception is discarded.
        /// </summary>
        private void ColumnsChanged()
        {
            try
            {
                // A copy is taken before the definitions are cleared, and only this copy is added
                // back.
                var rowRules = RowValidationRulesFilter.FilterDescriptors.ToList();
                RowValidationRulesFilter.ItemPropertyDefinitions.Clear();
                RowValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.ColumnFilters);
                RowValidationRulesFilter.FilterDescriptors.AddRange(rowRules);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Fires when a rule is added or removed. The view model receives the filter's own
        /// descriptor collection, including its logical operator.
        /// </summary>
        private void FileFiltersOnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            if (!_isLoading)
                _viewModel.FilePropertiesValidationRules = FilePropertiesValidationRulesFilter.FilterDescriptors;
        }

        /// <summary>
        /// Fires when an existing rule is edited, for example given a new value, without the number
        /// of rules changing.
        /// </summary>
        private void FilePropertiesFilterOnItemChanged(object sender, Telerik.Windows.Data.ItemChangedEventArgs<Telerik.Windows.Data.IFilterDescriptor> e)
        {
            if (!_isLoading)
                _viewModel.FilePropertiesValidationRules = FilePropertiesValidationRulesFilter.FilterDescriptors;
        }

        /// <summary>
        /// The rules edited in the row filter become the view model's row rules, which Save writes to
        /// the task; the rules added while loading change nothing.
        /// </summary>
        private void RowValidationFiltersOnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            if (!_isLoading)
                _viewModel.RowValidationRules = RowValidationRulesFilter.FilterDescriptors;
        }

        /// <summary>
        /// Performs the same write-back as a collection change, for edits to an existing row rule.
        /// </summary>
        private void RowValidationRulesFilterOnItemChanged(object sender, Telerik.Windows.Data.ItemChangedEventArgs<Telerik.Windows.Data.IFilterDescriptor> e)
        {
            if (!_isLoading)
                _viewModel.RowValidationRules = RowValidationRulesFilter.FilterDescriptors;
        }

        #endregion
        /// <summary>
        /// The content flag makes any later call return without loading the XAML again.
        /// </summary>
        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name includes the version number, so the XAML is located with a built
            // URI instead of a fixed one. For example, version "X" gives
            // "/GarbeNix.TaskFactory.TasksX.UI;component/...".
            var resourceLocater =
                new Uri("/GarbeNix.TaskFactory.Tasks" + ControlsHelper.GetVersionNumber() + ".UI;" +
                        "component/filegateway/views/filegatewaytaskview.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }
    }
}
