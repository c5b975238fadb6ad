/*
 * Runs the editor window for the file gateway source: it loads its markup, creates a view model,
 * and lets that view model close the window and report column changes. It then fills two filter
 * controls, one for file property rules and one for row validation rules, with the view model's
 * property definitions and saved rules. While those rules load, _isLoading is set. After that, any
 * edit in either control is copied back into the view model's matching rule collection through
 * CopyRules. The change handlers are attached before the saved rules are added, so the _isLoading
 * guard is what stops the load from writing back into its own source.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using IComponentConnector = System.Windows.Markup.IComponentConnector;

namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.Views
{
    using Telerik.Windows.Controls;
    using Telerik.Windows.Data;
    using Telerik.Windows.Controls.Data.DataFilter;

    using TFControls.ViewModels;
    using ViewModels;
    using TFClasses;

    public partial class FileGatewaySourceView : BaseWindow, IComponentConnector
    {
        /// <summary>
        /// Set only while the constructor adds the saved rules to the controls. CopyRules returns
        /// early while it is true, so the view model's collection, which is the very collection
        /// being read, is not cleared in the middle of the copy.
        /// </summary>
        private bool _isLoading = false;

        private FileGatewaySourceViewModel _viewModel;

        public FileGatewaySourceView(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // Must come first, since the named filter, header and footer controls used below are
            // only connected once the markup is loaded.
            InitComponent();

            var dialogService = new DialogService();
            _viewModel = new FileGatewaySourceViewModel(metaData, serviceProvider, dialogService);
            // The view model raises RequestClose to end the dialog, and this window's Close
            // handles it.
            _viewModel.RequestClose += Close;
            // Lets the view model trigger a rebuild of the row filter's column definitions.
            _viewModel.ColumnsChanged += ColumnsChanged;
            this.DataContext = _viewModel;

            _isLoading = true;

            // Set-up the file properties filter's special properties
            this.FilePropertiesValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.FilePropertiesFilters);
            // Attached after the AddRange above, so the initial definitions get in. Later
            // additions whose ComponentType is set are cancelled.
            this.FilePropertiesValidationRulesFilter.ItemPropertyDefinitions.CollectionChanging += ItemPropertyDefinitionsOnCollectionChanging;
            // Both structural changes (descriptors added or removed) and value changes on an
            // existing descriptor push the whole rule set back to the view model.
            this.FilePropertiesValidationRulesFilter.FilterDescriptors.CollectionChanged += FileFiltersOnCollectionChanged;
            this.FilePropertiesValidationRulesFilter.FilterDescriptors.ItemChanged += FilePropertiesFilterOnItemChanged;
            var filters = _viewModel.FilePropertiesValidationRules;

            if (filters != null)
            {
                // The saved rules are a CompositeFilterDescriptorCollection; both its descriptors
                // and its AND/OR operator are copied.
                this.FilePropertiesValidationRulesFilter.FilterDescriptors.AddRange(filters);
                this.FilePropertiesValidationRulesFilter.FilterDescriptors.LogicalOperator = filters.LogicalOperator;
            }

            // Set-up the column properties filter's special properties
            this.RowValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.ColumnFilters);
            // Same wiring as the file filter, aimed at RowValidationRules.
            this.RowValidationRulesFilter.FilterDescriptors.CollectionChanged += RowValidationFiltersOnCollectionChanged;
            this.RowValidationRulesFilter.ItemPropertyDefinitions.CollectionChanging += ItemPropertyDefinitionsOnCollectionChanging_1;
            this.RowValidationRulesFilter.FilterDescriptors.ItemChanged += RowValidationRulesFilterOnItemChanged;

            filters = _viewModel.RowValidationRules;

            if (filters != null)
            {
                this.RowValidationRulesFilter.FilterDescriptors.AddRange(filters);
                this.RowValidationRulesFilter.FilterDescriptors.LogicalOperator = filters.LogicalOperator;
            }
            // From here on, every change in either filter is copied to the view model.
            _isLoading = false;

            this.ComponentLevel = ComponentLevelEnum.Professional;
            this.HelpId = "filegatewaysource";
            this.TfFooterControl.DataContext = new FooterControlViewModel(this);

            // If the icon resource cannot be read, the window keeps its default icon and still
            // opens. The header image below is handled the same way.
            try
            {
                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.FileGatewaySource.ico");
            }
            catch (Exception ex)
            {
            }

            try
            {
                this.TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.FileGatewaySource_50.png");
            }
            catch (Exception ex)
            {
            }

        }

        /// <summary>
        /// Cancels only Add actions for definitions with a non-null ComponentType. Removals and
        /// other additions pass through.
        /// </summary>
        private void ItemPropertyDefinitionsOnCollectionChanging(object sender, CollectionChangingEventArgs collectionChangingEventArgs)
        {
            if (collectionChangingEventArgs.Action == global::System.ComponentModel.CollectionChangeAction.Add && ((ItemPropertyDefinition)collectionChangingEventArgs.Item).ComponentType != null)
            {
                collectionChangingEventArgs.Cancel = true;
            }
        }

        /// <summary>
        /// Same rule as above, applied to the row validation filter's definitions.
        /// </summary>
        private void ItemPropertyDefinitionsOnCollectionChanging_1(object sender, CollectionChangingEventArgs collectionChangingEventArgs)
        {
            if (collectionChangingEventArgs.Action == global::System.ComponentModel.CollectionChangeAction.Add && ((ItemPropertyDefinition)collectionChangingEventArgs.Item).ComponentType != null)
            {
                collectionChangingEventArgs.Cancel = true;
            }
        }

        /// <summary>
        /// Takes a snapshot of the current descriptors, swaps in the view model's current
        /// ColumnFilters, then adds the snapshot back. Since _isLoading is false here, adding them
        /// back fires CollectionChanged, which copies them into RowValidationRules. Any exception
        /// stops the rebuild at whatever step it had reached.
        /// </summary>
        private void ColumnsChanged(object o, EventArgs eventArgs)
        {
            try
            {
                // Columns changed, re-seed column related values...
                var validationRule = RowValidationRulesFilter.FilterDescriptors.ToList();
                RowValidationRulesFilter.ItemPropertyDefinitions.Clear();
                RowValidationRulesFilter.ItemPropertyDefinitions.AddRange(_viewModel.ColumnFilters);
                RowValidationRulesFilter.FilterDescriptors.AddRange(validationRule);
            }
            catch
            {}
        }

        private void FileFiltersOnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            CopyRules(FilePropertiesValidationRulesFilter.FilterDescriptors, _viewModel.FilePropertiesValidationRules);
        }

        private void FilePropertiesFilterOnItemChanged(object sender, ItemChangedEventArgs<IFilterDescriptor> e)
        {
            CopyRules(FilePropertiesValidationRulesFilter.FilterDescriptors, _viewModel.FilePropertiesValidationRules);
        }

        private void RowValidationFiltersOnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            CopyRules(RowValidationRulesFilter.FilterDescriptors, _viewModel.RowValidationRules);
        }

        private void RowValidationRulesFilterOnItemChanged(object sender, ItemChangedEventArgs<IFilterDescriptor> e)
        {
            CopyRules(RowValidationRulesFilter.FilterDescriptors, _viewModel.RowValidationRules);
        }

        /// <summary>
        /// Hands the rules edited in a filter control to the view model, which saves them. While the saved rules are
        /// being loaded into the control nothing is copied back.
        /// </summary>
        private void CopyRules(CompositeFilterDescriptorCollection edited, CompositeFilterDescriptorCollection rules)
        {
            // Skips the copy during loading and when there is nowhere to save. It also skips when
            // both arguments are the same collection, since Clear would then empty the only copy
            // of the rules.
            if (_isLoading || rules == null || ReferenceEquals(edited, rules))
            {
                return;
            }

            // Replaces the saved rules instead of merging, so descriptors removed in the control
            // are removed from the saved set too. The AND/OR operator is carried over as well.
            rules.Clear();
            rules.AddRange(edited);
            rules.LogicalOperator = edited.LogicalOperator;
        }

        /// <summary>
        /// Loads the window's markup once. The _contentLoaded flag turns any repeat call into a
        /// no-op.
        /// </summary>
        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The assembly part of the resource path includes ControlsHelper.GetVersionNumber(),
            // so the markup is looked up in the assembly whose name carries that version.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/sources/filegateway/views/filegatewaysourceview.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
