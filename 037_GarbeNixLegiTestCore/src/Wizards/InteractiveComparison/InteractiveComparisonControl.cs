/*
 * Builds the comparison view model, makes it the DataContext and keeps the view in step with it.
 * CreateViewModel moves the PropertyChanged subscription to the new view model, fills the Actual
 * and Expected connection menus from the info's factories, and hands the view model's column lists
 * to a shared converter resource. On first load, both grids get scroll handlers that keep their
 * offsets matched and column-header menu handlers that report the clicked column to the view
 * model. The query execution handlers pass through to the view model when one exists.
 */
#region Usings
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Converters;
using GarbeNix.RowStoreGrid.UI;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.Windows.Controls;
using Telerik.Windows;
#endregion //using


namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// Interaction logic for InteractiveComparisonControl.xaml
    /// </summary>
    public partial class InteractiveComparisonControl
    {
        public InteractiveComparisonControlViewModel ViewModel { get; set; }
        public InteractiveComparisonControl()
        {
            InitializeComponent();
            Loaded += OnLoaded;
        }

        #region User Interaction Methods
        public void CreateViewModel(IDispatcher dispatcherWrapper, 
            IExtendedDialogProvider dialogProvider,
            DataComparisonInfo info)
        {
            // Detaching first stops a replaced view model from still triggering list refreshes on
            // this control.
            if (ViewModel != null)
            {
                ViewModel.PropertyChanged -= ViewModelOnPropertyChanged;
            }

            // DataContext and ViewModel get the same instance, so XAML bindings and this
            // code-behind work on one object.
            DataContext = ViewModel = new InteractiveComparisonControlViewModel(
                dispatcherWrapper,
                dialogProvider,
                info);
            
            ViewModel.PropertyChanged += ViewModelOnPropertyChanged;
            // Called here and again in OnLoaded, so the converter gets its columns whichever comes
            // first: view model creation or the resource becoming resolvable.
            SetConverterColumns();

            // A null factory list leaves both menus empty. Each call clears earlier items first,
            // so calling CreateViewModel again replaces the entries.
            CreateCategorizedMenuItems(RadContextMenu.GetContextMenu(ActualMenuButton), info?.ConnectionFactories, ViewModel.AddActualConnection);
            CreateCategorizedMenuItems(RadContextMenu.GetContextMenu(ExpectedMenuButton), info?.ConnectionFactories, ViewModel.AddExpectedConnection);

        }

        private static void CreateCategorizedMenuItems(ItemsControl menu, System.Collections.Generic.IEnumerable<IElementFactory<ITestAsset>> factories, Action<IGridDataProvider> addAction)
        {
            menu?.Items.Clear();
            if (factories == null)
            {
                return;
            }

            // Items are sorted by factory name, so factories named "Sql" and "Csv" appear as Csv,
            // then Sql. OrderBy is stable, so duplicate names keep their original order.
            foreach (var factory in factories.OrderBy(c => c.Name))
            {
                menu.Items.Add(AddMenuItem(factory, addAction));
            }
        }

        private static RadMenuItem AddMenuItem(IElementFactory<ITestAsset> assetFactory, Action<IGridDataProvider> addAction)
        {
            // Header shows the factory name, and Tag keeps the factory's test category name on the
            // item.
            var item = new RadMenuItem
            {
                Header = assetFactory.Name,
                Tag = assetFactory.TestCategory.Name
            };
            // The lambda captures this factory and action, so each click creates a fresh asset
            // rather than reusing one.
            item.Click += (sender, args) => AddConnection(assetFactory, addAction);
            return item;
        }

        private static void AddConnection(IElementFactory<ITestAsset> assetFactory, Action<IGridDataProvider> addAction)
        {
            var infoProvider = assetFactory.Create() as IGridDataProvider; // some test types do not have a data provider and therefore no associated factory
            // An asset that isn't an IGridDataProvider is dropped, and that menu click then has no
            // effect.
            if (infoProvider != null)
            {
                addAction(infoProvider);
            }
        }

        private void ViewModelOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            //mapping columns changed, need to update column accepted types on lists
            if (propertyChangedEventArgs.PropertyName == "KeyColumnMappings" || propertyChangedEventArgs.PropertyName == "ComparisonColumnMappings" || propertyChangedEventArgs.PropertyName == "AggregateComparisonColumnMappings")
            {
                // All three lists refresh whichever mapping changed. Items.Refresh rebuilds each
                // list's view, so its item templates bind again against the new mappings.
                KeyMappingsListBox.Items.Refresh();
                ComparisonMappingsListBox.Items.Refresh();
                AggregateMappingsListBox.Items.Refresh();
            }
        }

        #region Event Handlers
        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Unhooking here means a later Loaded event, such as after the control is reattached
            // to the tree, doesn't attach the grid handlers a second time.
            Loaded -= OnLoaded;

            ExpectedGridView.ScrollChanged += ExpectedGridViewOnScrollChanged;
            ActualGridView.ScrollChanged += ActualGridViewOnScrollChanged;
            ExpectedGridView.ColumnContextMenuRequested += ExpectedGridViewOnColumnContextMenuRequested;
            ActualGridView.ColumnContextMenuRequested += ActualGridViewOnColumnContextMenuRequested;

            SetConverterColumns();
        }

        private void SetConverterColumns()
        {
            var converter = TryFindResource("ColumnEntryConverter") as PairedColumnEntryConverter; // may not be loaded when converter is used from DataTemplates
            // If either is missing, the converter keeps whatever column lists it held before.
            if (converter != null && ViewModel != null)
            {
                converter.LeftColumns = ViewModel.LeftColumns;
                converter.RightColumns = ViewModel.RightColumns;
            }
        }

        private void ActualGridViewOnColumnContextMenuRequested(object sender, ColumnContextMenuRequestedEventArgs e)
        {
            // FindResource throws when the key can't be resolved, unlike TryFindResource, and the
            // cast yields null if the resource isn't a RadContextMenu.
            e.Menu = FindResource("ColumnHeaderMenu") as RadContextMenu;
            // Passing Actual tells the view model which grid the column index belongs to.
            ViewModel?.SetContextMenuColumn(ViewModel.Actual, e.ColumnIndex);
        }

        private void ExpectedGridViewOnColumnContextMenuRequested(object sender, ColumnContextMenuRequestedEventArgs e)
        {
            e.Menu = FindResource("ColumnHeaderMenu") as RadContextMenu;
            ViewModel?.SetContextMenuColumn(ViewModel.Expected, e.ColumnIndex);
        }

        private void ActualGridViewOnScrollChanged(object sender, ScrollChangedEventArgs scrollChangedEventArgs)
        {
            MatchScroll(ActualGridView.ScrollViewer, ExpectedGridView.ScrollViewer);
        }

        private void ExpectedGridViewOnScrollChanged(object sender, ScrollChangedEventArgs scrollChangedEventArgs)
        {
            MatchScroll(ExpectedGridView.ScrollViewer, ActualGridView.ScrollViewer);
        }

        private static void MatchScroll(System.Windows.Controls.ScrollViewer sourceScrollViewer, System.Windows.Controls.ScrollViewer targetScrollViewer)
        {
            // Either ScrollViewer can be null, for example before the grid's template has been
            // applied, and then nothing is synced.
            if (sourceScrollViewer == null || targetScrollViewer == null)
            {
                return;
            }

            // The tolerance ends the echo between the two grids. If the source is at 120 and the
            // target at 80, the target moves to 120. Its own ScrollChanged then calls back, finds
            // a difference of 0, and does nothing.
            if (Math.Abs(targetScrollViewer.VerticalOffset - sourceScrollViewer.VerticalOffset) > 0.001f)
            {
                targetScrollViewer.ScrollToVerticalOffset(sourceScrollViewer.VerticalOffset);
            }

            if (Math.Abs(targetScrollViewer.HorizontalOffset - sourceScrollViewer.HorizontalOffset) > 0.001f)
            {
                targetScrollViewer.ScrollToHorizontalOffset(sourceScrollViewer.HorizontalOffset);
            }
        }

        /// <summary>
        /// Referenced only from XAML, which is why the code analysis warning for uncalled private
        /// code is suppressed.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is hooked to event by XAML")]
        private void OnExpectedQueryExecutionRequested(object sender, EventArgs e)
        {
            ViewModel?.ExecuteExpectedQuery();
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is hooked to event by XAML")]
        private void OnActualQueryExecutionRequested(object sender, EventArgs e)
        {
            ViewModel?.ExecuteActualQuery();
        }
        #endregion
        #endregion
    }
}
