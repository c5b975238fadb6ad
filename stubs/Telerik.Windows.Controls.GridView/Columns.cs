// Stand-ins for the Telerik UI for WPF grid columns, derived from the stock DataGridTemplateColumn:
// GridViewColumn, GridViewBoundColumnBase, GridViewDataColumn, GridViewComboBoxColumn, GridViewCheckBoxColumn.
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls.GridView;

namespace Telerik.Windows.Controls
{
    public class GridViewColumn : DataGridTemplateColumn
    {
        public static readonly DependencyProperty UniqueNameProperty =
            DependencyProperty.Register("UniqueName", typeof(string), typeof(GridViewColumn), new PropertyMetadata(null));

        public static readonly DependencyProperty CellEditTemplateProperty = DependencyProperty.Register(
            "CellEditTemplate", typeof(DataTemplate), typeof(GridViewColumn),
            new PropertyMetadata(null, (d, e) => ((DataGridTemplateColumn)d).CellEditingTemplate = (DataTemplate)e.NewValue));

        public static readonly DependencyProperty TagProperty =
            DependencyProperty.Register("Tag", typeof(object), typeof(GridViewColumn), new PropertyMetadata(null));

        public object Tag
        {
            get { return GetValue(TagProperty); }
            set { SetValue(TagProperty, value); }
        }

        /// <summary>Whether the column offers a filter; the stand-in grid shows no filter row.</summary>
        public bool IsFilterable { get; set; } = true;

        public string UniqueName
        {
            get { return (string)GetValue(UniqueNameProperty); }
            set { SetValue(UniqueNameProperty, value); }
        }

        public DataTemplate CellEditTemplate
        {
            get { return (DataTemplate)GetValue(CellEditTemplateProperty); }
            set { SetValue(CellEditTemplateProperty, value); }
        }

        /// <summary>Makes the element a cell shows; by default the column's cell template.</summary>
        public virtual FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            var template = CellTemplate ?? (CellTemplateSelector == null ? null : CellTemplateSelector.SelectTemplate(dataItem, cell));
            if (template == null) return null;
            return new ContentPresenter { Content = dataItem, ContentTemplate = template };
        }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            var gridCell = new GridViewCell { Column = this, DataContext = dataItem };
            gridCell.Content = CreateCellElement(gridCell, dataItem);
            return gridCell;
        }
    }

    /// <summary>A column bound to one member of the item through DataMemberBinding.</summary>
    public class GridViewBoundColumnBase : GridViewColumn
    {
        public Binding DataMemberBinding { get; set; }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            var element = base.CreateCellElement(cell, dataItem);
            if (element != null || DataMemberBinding == null) return element;
            var text = new TextBlock();
            text.SetBinding(TextBlock.TextProperty, DataMemberBinding);
            return text;
        }
    }

    public class GridViewDataColumn : GridViewBoundColumnBase
    {
    }

    public class GridViewCheckBoxColumn : GridViewBoundColumnBase
    {
        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            if (DataMemberBinding == null || CellTemplate != null) return base.CreateCellElement(cell, dataItem);
            var box = new CheckBox { IsEnabled = !IsReadOnly };
            box.SetBinding(System.Windows.Controls.Primitives.ToggleButton.IsCheckedProperty, DataMemberBinding);
            return box;
        }
    }

    public class GridViewComboBoxColumn : GridViewBoundColumnBase
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(GridViewComboBoxColumn), new PropertyMetadata(null));

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public string DisplayMemberPath { get; set; }
        public string SelectedValueMemberPath { get; set; }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            if (DataMemberBinding == null || CellTemplate != null) return base.CreateCellElement(cell, dataItem);
            var combo = new ComboBox { ItemsSource = ItemsSource, DisplayMemberPath = DisplayMemberPath, SelectedValuePath = SelectedValueMemberPath, IsEnabled = !IsReadOnly };
            combo.SetBinding(System.Windows.Controls.Primitives.Selector.SelectedValueProperty, DataMemberBinding);
            return combo;
        }
    }
}
