/*
 * Turns a bound IDataDrivenDataTarget into a DataDrivenTestSource for the view model, and lets the
 * user add new grid data providers to TargetSuite through a context menu. CreateViewModel has to
 * run before DataDrivenDataTarget is set, because the change handler calls ViewModel without
 * checking it. It also fills the menu of MiniPathButton with one item per asset factory that
 * implements IGridDataProvider. Clicking an item creates a provider and opens an asset editor on
 * TargetSuite. Only when the editor is accepted is the provider added to both TargetSuite and the
 * view model, so TargetSuite must be assigned before any item is clicked.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using Telerik.Windows;
using Telerik.Windows.Controls;

namespace GarbeNix.LegiTest.Core.Helper.DataDrivenTesting
{
    /// <summary>
    /// Interaction logic for DataDrivenTestingControl.xaml
    /// </summary>
    public partial class DataDrivenTestingControl
    {
        #region Fields

        /// <summary>
        /// Depedency property required to support data binding.
        /// </summary>
        public static readonly DependencyProperty DataDrivenDataTargetProperty =
            DependencyProperty.Register(
                "DataDrivenDataTarget", typeof (IDataDrivenDataTarget), typeof (DataDrivenTestingControl),
                new PropertyMetadata(null, DataDrivenDataTargetChanged));

        private ITestSuite _testSuite;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDrivenTestingControl"/> class.
        /// </summary>
        public DataDrivenTestingControl()
        {
            InitializeComponent();
        }

        #endregion

        #region Data Driven Data Target Changed Event Listener

        /// <summary>
        /// Handles Any Changes to the <see cref="DataDrivenDataTarget"/> provided by the outside world.
        /// </summary>
        /// <param name="dependencyObject">DataDritenTestingControl</param>
        /// <param name="dependencyPropertyChangedEventArgs">Specific Event Handling</param>
        private static void DataDrivenDataTargetChanged(DependencyObject dependencyObject,
                                                        DependencyPropertyChangedEventArgs
                                                            dependencyPropertyChangedEventArgs)
        {
            // The callback is static, so the instance comes from the sender; a sender of any other
            // type is ignored.
            var ddTestControl = dependencyObject as DataDrivenTestingControl;
            if (ddTestControl == null)
            {
                return;
            }

            // A non-null target builds a fresh source from the grid data providers of the target's
            // owning suite and group. Setting null clears the view model's source instead of
            // keeping the old one.
            if (ddTestControl.DataDrivenDataTarget != null)
            {
                ddTestControl.ViewModel.SetSource(new DataDrivenTestSource(ddTestControl.DataDrivenDataTarget));
            }
            else
            {
                ddTestControl.ViewModel.SetSource(null);
            }
        }

        #endregion

        /// <summary>
        /// Gets or sets the Data target.
        /// </summary>
        public IDataDrivenDataTarget DataDrivenDataTarget
        {
            // Reading and writing go through the dependency property store, so bindings and direct
            // assignment both raise DataDrivenDataTargetChanged.
            get { return (IDataDrivenDataTarget) GetValue(DataDrivenDataTargetProperty); }
            set { SetValue(DataDrivenDataTargetProperty, value); }
        }

        /// <summary>
        /// Create's the ViewModel Required to persist the information the control has put forth.
        /// </summary>
        public void CreateViewModel(IDispatcher dispatcherWrapper, IExtendedDialogProvider dialogProvider)
        {
            // Assigning both in one statement makes bindings under RootGrid resolve against the
            // same instance the control later calls.
            RootGrid.DataContext = ViewModel = new DataDrivenTestingControlViewModel(dispatcherWrapper, dialogProvider);

            // RadContextMenu.GetContextMenu reads the menu attached to MiniPathButton. The factory
            // filter keeps only assets that implement IGridDataProvider.
            CreateCategorizedMenuItems(RadContextMenu.GetContextMenu(MiniPathButton),
                                       ElementManager.Assets.Where(x => x.Implements<IGridDataProvider>()),
                                       CreateNewConnection);
        }
        private static void CreateCategorizedMenuItems(ItemsControl menu, IEnumerable<IElementFactory<ITestAsset>> factories, System.Action<IGridDataProvider> addAction)
        {
            // With null factories the existing items stay as they are. Otherwise the menu is
            // cleared first, so calling CreateViewModel again rebuilds the list without
            // duplicates.
            if (factories == null)
            {
                return;
            }
            menu.Items.Clear();
            // Items are sorted by factory name, for example "Csv" before "Sql".
            foreach (var assetType in factories.OrderBy(x => x.Name))
            {
                menu.Items.Add(CreateCategorizedMenuItem(assetType, addAction));
            }
        }
        private void CreateNewConnection(IGridDataProvider dataProvider)
        {
            // gain proper descriptor
            var testSuite = new TestSuite();
            // The provider sits in a local suite that is dropped after this method; only
            // TargetSuite is passed to the editor.
            testSuite.Assets.Add(dataProvider);
            var assetEditor = new AssetEditorDialog(TargetSuite, dataProvider);
            var result = assetEditor.ShowVsDialog();

            // ShowVsDialog returns a nullable bool. A null or false result discards the provider,
            // so neither TargetSuite nor the view model changes.
            if (result.HasValue && result.Value)
            {
                TargetSuite.Assets.Add(dataProvider);
                ViewModel.AddConnection(dataProvider);
            }
        }
        private static RadMenuItem CreateCategorizedMenuItem(IElementFactory<ITestAsset> assetFactory, System.Action<IGridDataProvider> addAction)
        {
            // The header shows the factory name and the tag carries its test category name.
            var menuItem = new RadMenuItem
            {
                Header = assetFactory.Name,
                Tag = assetFactory.TestCategory.Name,
            };
            // The lambda captures this factory and action, so each click creates a new provider.
            menuItem.Click +=
                (sender, args) => AddConnection(assetFactory, addAction);

            return menuItem;
        }
        private static void AddConnection(IElementFactory<ITestAsset> assetFactory, System.Action<IGridDataProvider> addAction)
        {
            // If the factory's product is not an IGridDataProvider, the click does nothing.
            var dataProvider = assetFactory.Create() as IGridDataProvider;

            if (dataProvider == null) return;

            addAction(dataProvider);
        }

        /// <summary>
        /// Gets a referecne to the ViewModel.
        /// </summary>
        public DataDrivenTestingControlViewModel ViewModel { get; set; }
        /// <summary>
        /// Gets /sets the Targeted testsuite for this control.
        /// </summary>
        public ITestSuite TargetSuite
        {
            // This is a plain backing field with no change notification, so assigning it does not
            // rebuild the source or the menu.
            get { return _testSuite; }
            set { _testSuite = value; }
        }
    }
}
