/*
 * Shows an IAugmentedGrid in the inner data grid named Grid and rebuilds it whenever DataGrid or
 * MaximumRowCount changes. Both paths end in SetGrid, which disposes a replaced grid, then
 * SetGridCore clears the old rows and CreateColumns builds one column per type handler. Rows are
 * wrapped in OwnerGridRow objects, and each cell's background comes from
 * GridRowCellToBrushConverter through a style from CreateCellStyle. After each rebuild the
 * ScrollViewer is looked up again and its scroll events are forwarded as ScrollChanged. Header
 * clicks and right-clicks on cells raise ColumnContextMenuRequested and open whatever menu a
 * handler supplies.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using GarbeNix.Common.Helper;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A composite user control that shows the contents of a <see cref="IAugmentedGrid"/>.
    /// </summary>
    public partial class RowStoreGridView: UserControl
    {
        /// <summary>
        /// The grid currently shown; this control owns it and disposes it once a different grid is
        /// set.
        /// </summary>
        private IAugmentedGrid _augmentedGrid;

        /// <summary>
        /// The maximum row count property
        /// </summary>
        public static readonly DependencyProperty MaximumRowCountProperty = DependencyProperty.Register(
            "MaximumRowCount",
            typeof (int),
            typeof (RowStoreGridView),
            new PropertyMetadata(5000, MaximumRowCountChangedCallback));

        /// <summary>
        /// The data grid property
        /// </summary>
        public static readonly DependencyProperty DataGridProperty = DependencyProperty.Register(
            "DataGrid",
            typeof (IAugmentedGrid),
            typeof (RowStoreGridView),
            new PropertyMetadata(null, OnDataGridChanged));

        /// <summary>
        /// Initializes a new instance of the <see cref="RowStoreGridView"/> class.
        /// </summary>
        public RowStoreGridView()
        {
            InitializeComponent();
            // Bindings declared on the inner grid therefore resolve against this control and its
            // properties.
            Grid.DataContext = this;
        }

        /// <summary>
        /// Rebuilds rows from the same grid instance, so SetGrid skips disposal and only applies
        /// the new row limit.
        /// </summary>
        private static void MaximumRowCountChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RowStoreGridView)?.RefreshGrid();
        }

        /// <summary>
        /// Gets or sets the maximum number of rows to be displayed in the grid.
        /// </summary>
        /// <value>The maximum number of rows displayed.</value>
        public int MaximumRowCount
        {
            get { return (int) GetValue(MaximumRowCountProperty); }
            set { SetValue(MaximumRowCountProperty, value); }
        }

        /// <summary>
        /// A null new value is passed through, so SetGrid disposes the previous grid and leaves the
        /// view empty.
        /// </summary>
        private static void OnDataGridChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as RowStoreGridView;
            var grid = e.NewValue as IAugmentedGrid;
            if (control == null) return;
            control.SetGrid(grid);
        }

        /// <summary>
        /// Gets the scroll viewer displaying the rows and columns of the underlying data grid.
        /// </summary>
        /// <value>The scroll viewer.</value>
        public ScrollViewer ScrollViewer { get; private set; }

        /// <summary>
        /// Finds a visual child.
        /// </summary>
        /// <typeparam name="T">The type of the child to find.</typeparam>
        /// <param name="dependencyObject">The dependency object.</param>
        /// <returns>The first descendant of the given type, or null.</returns>
        public static T FindVisualChild<T>(DependencyObject dependencyObject) where T : DependencyObject
        {
            // Searches depth first and returns the first match in child order, testing each child
            // before its descendants; a null start or no match yields null.
            if (dependencyObject != null)
            {
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(dependencyObject); i++)
                {
                    var child = VisualTreeHelper.GetChild(dependencyObject, i);
                    var childOfType = child as T;
                    if (childOfType != null)
                    {
                        return childOfType;
                    }
                    var foundChild = FindVisualChild<T>(child);
                    if (foundChild != null)
                    {
                        return foundChild;
                    }
                }
            }

            return null;
        }

        private void RefreshGrid()
        {
            SetGrid(_augmentedGrid);
        }

        /// <summary>
        /// Setting the same instance again skips disposal but still rebuilds; the old grid is
        /// disposed before the field changes, so it is never disposed twice by this method.
        /// </summary>
        private void SetGrid(IAugmentedGrid augmentedGrid)
        {
            if (_augmentedGrid != augmentedGrid)
            {
                _augmentedGrid?.Dispose();
                _augmentedGrid = augmentedGrid;
            }
            SetGridCore(augmentedGrid);
            if (ScrollViewer != null)
            {
                // Unhooks the previous viewer first so a rebuild does not forward each scroll
                // event twice.
                ScrollViewer.ScrollChanged -= ScrollViewerOnScrollChanged;
            }
            // Finds the first ScrollViewer below this control; it can be null before the template
            // is applied, and forwarding then stays off until the next rebuild.
            ScrollViewer = FindVisualChild<ScrollViewer>(this);
            if (ScrollViewer != null)
            {
                ScrollViewer.ScrollChanged += ScrollViewerOnScrollChanged;
            }
        }

        private void SetGridCore(IAugmentedGrid augmentedGrid)
        {
            // Cleanup drops each old row's references and raises PropertyChanged with an empty
            // name, so bindings still attached re-read the indexer, which then returns an empty
            // string.
            Grid.Items.OfType<OwnerGridRow>().Each(x => x.Cleanup());
            Grid.Columns.Clear();
            Grid.ItemsSource = null;
            Grid.Items.Clear();
            Grid.Items.Refresh();
            if (augmentedGrid != null)
            {
                CreateColumns(augmentedGrid);
                // Only the first MaximumRowCount rows are wrapped, e.g. 12000 rows with the
                // default 5000 show rows 0 to 4999; the position i becomes the row index used by
                // RowHighlights and by CellReference.Y.
                Grid.ItemsSource = new
                    System.Collections.ObjectModel.ReadOnlyCollection<OwnerGridRow>(
                    new System.Collections.Generic.List<OwnerGridRow>(augmentedGrid.Grid.Take(MaximumRowCount)
                        .Select((x, i) => new OwnerGridRow(x, augmentedGrid, i))));
                // Forces a layout pass so ActualWidth reflects the content before widths are
                // capped at 150, e.g. a column measured at 320 becomes 150 while one at 80 stays
                // 80.
                Grid.UpdateLayout();
                Grid.Columns.Each(x =>
                {
                    x.Width = Math.Min(x.ActualWidth, 150);
                });
                Grid.InvalidateVisual();
            }
        }

        private void CreateColumns(IAugmentedGrid augmentedGrid)
        {
            object template = FindResource("CellTemplate");
            var cellBaseStyle = FindResource("DataGridCellStyle1") as Style;
            var headerTemplate = FindResource("RowHeaderContentTemplate") as DataTemplate;
            var keyHeaderTemplate = FindResource("RowHeaderKeyContentTemplate") as DataTemplate;
            // Column i binds to the indexer as "[i]" and uses i for its highlight converter,
            // fading and key header, so these indexes must match the type handler order.
            for (int i = 0; i < augmentedGrid.Grid.TypeHandlers.Count; i++)
            {
                double columnOpacity = 1.0;
                if (augmentedGrid.FadedIndexes.Contains(i))
                {
                    // Faded columns are drawn at half opacity through the cell style's trigger.
                    columnOpacity = .5;
                }
                var rowStoreColumn = augmentedGrid.Grid.TypeHandlers[i];
                var cellStyle = CreateCellStyle(i, columnOpacity, cellBaseStyle, template);
                var column = new DataGridTextColumn()
                {
                    CanUserReorder = false,
                    CanUserResize = true,
                    CanUserSort = false,
                    Binding = new Binding($"[{i}]"),
                    Header = rowStoreColumn.ColumnName,
                    HeaderTemplateSelector = new ColumnHeaderSelector(augmentedGrid.KeyIndexes.Contains(i), headerTemplate, keyHeaderTemplate),
                    CellStyle = cellStyle
                };
                Grid.Columns.Add(column);
            }
        }

        /// <summary>
        /// Builds a per-column cell style on top of the base style; the converter receives the
        /// cell's data context, the OwnerGridRow, and gets the column index from its constructor.
        /// </summary>
        private static Style CreateCellStyle(int index, double columnOpacity, Style baseStyle, object template)
        {
            var style = new Style()
            {
                TargetType = typeof(DataGridCell),
                BasedOn = baseStyle
            };
            // The background and opacity setters apply only while the cell is not selected, so
            // selection visuals take over from highlighting and fading.
            var trigger = new Trigger { Property = DataGridCell.IsSelectedProperty, Value = false };
            style.Triggers.Add(trigger);
            trigger.Setters.Add(new Setter
            {
                Property = Control.BackgroundProperty,
                Value = new Binding { Converter = new GridRowCellToBrushConverter(index) }
            });
            trigger.Setters.Add(new Setter
            {
                Property = OpacityProperty,
                Value = columnOpacity
            });
            // The template setter sits outside the trigger and applies whether or not the cell is
            // selected.
            style.Setters.Add(new Setter(Control.TemplateProperty, template));
            return style;
        }

        private void ScrollViewerOnScrollChanged(object sender, ScrollChangedEventArgs scrollChangedEventArgs)
        {
            // Re-raises the viewer's event with this control as sender so subscribers need not
            // find the inner viewer.
            ScrollChanged.Raise(this, scrollChangedEventArgs);
        }

        /// <summary>
        /// Gets or sets the data grid being viewed.
        /// </summary>
        /// <value>The data grid.</value>
        public IAugmentedGrid DataGrid
        {
            get { return (IAugmentedGrid) GetValue(DataGridProperty); }
            set { SetValue(DataGridProperty, value); }
        }

        /// <summary>
        /// Occurs when the underlying scroll viewer scrolls.
        /// </summary>
        public event EventHandler<ScrollChangedEventArgs> ScrollChanged;

        /// <summary>
        /// Occurs when a context menu is requested for content within a column.
        /// </summary>
        public event EventHandler<ColumnContextMenuRequestedEventArgs> ColumnContextMenuRequested;

        private void ColumnHeaderMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            ShowContextMenu(sender as DataGridColumnHeader);
        }

        private void ShowContextMenu(DataGridColumnHeader columnHeader)
        {
            if (columnHeader != null)
            {
                ShowContextMenu(columnHeader.DisplayIndex, columnHeader);
            }
        }

        /// <summary>
        /// Passes the display index; since CanUserReorder is false it equals the column's position
        /// and so its type handler index.
        /// </summary>
        private void ShowContextMenu(int displayIndex, UIElement target)
        {
            var args = new ColumnContextMenuRequestedEventArgs(displayIndex);
            ColumnContextMenuRequested.Raise(this, args);
            // A menu opens only when some handler set Menu; with no handler or no menu, nothing is
            // shown.
            if (args.Menu != null)
            {
                args.Menu.PlacementTarget = target;
                args.Menu.Placement = PlacementMode.Bottom;
                args.Menu.IsOpen = true;
            }
        }

        private void ColumnHeaderClick(object sender, RoutedEventArgs e)
        {
            ShowContextMenu(sender as DataGridColumnHeader);
        }

        /// <summary>
        /// The walk starts at the parent of the original source and stops at the first DataGridCell
        /// that has a column; clicks outside cells reach the root and show nothing.
        /// </summary>
        private void Grid_OnMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            DependencyObject current = e.OriginalSource as DependencyObject;
            while (current != null)
            {
                current = VisualTreeHelper.GetParent(current);
                var cell = current as DataGridCell;
                if (cell?.Column != null)
                {
                    ShowContextMenu(cell.Column.DisplayIndex, cell);
                    break;
                }
            }
        }
    }
}
