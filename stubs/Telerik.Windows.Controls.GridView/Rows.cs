// Stand-ins for the rows, cells and cell infos of the Telerik UI for WPF grid (GridViewRowItem, GridViewRow, GridViewCell, GridViewCellInfo).
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewRowItem : DataGridRow
    {
        /// <summary>The data item the row shows.</summary>
        public object Item { get { return base.Item; } }

        /// <summary>The cells of the row, in column order.</summary>
        public IList<GridViewCell> Cells
        {
            get { return this.ChildrenOfType<GridViewCell>().OrderBy(c => c.Column == null ? 0 : c.Column.DisplayIndex).ToList(); }
        }
    }

    public class GridViewRow : GridViewRowItem
    {
        public static readonly DependencyProperty IsExpandedProperty = DependencyProperty.Register(
            "IsExpanded", typeof(bool), typeof(GridViewRow),
            new PropertyMetadata(false, (d, e) =>
            {
                var row = (GridViewRow)d;
                var tree = row.ParentOfType<RadTreeListView>();
                if (tree != null) tree.OnRowIsExpandedChanged(row);
            }));

        public static readonly DependencyProperty IsExpandableProperty =
            DependencyProperty.Register("IsExpandable", typeof(bool), typeof(GridViewRow), new PropertyMetadata(true));

        public bool IsExpanded
        {
            get { return (bool)GetValue(IsExpandedProperty); }
            set { SetValue(IsExpandedProperty, value); }
        }

        public bool IsExpandable
        {
            get { return (bool)GetValue(IsExpandableProperty); }
            set { SetValue(IsExpandableProperty, value); }
        }
    }

    /// <summary>The content of one grid cell; hosts what the column's CreateCellElement made.</summary>
    public class GridViewCell : ContentControl
    {
        public GridViewColumn Column { get; internal set; }

        public GridViewRowItem ParentRow { get { return this.ParentOfType<GridViewRowItem>(); } }

        /// <summary>Puts the cell's grid into edit mode on this cell.</summary>
        public bool BeginEdit()
        {
            var grid = this.ParentOfType<DataGrid>();
            var cell = this.ParentOfType<DataGridCell>();
            if (grid == null || cell == null) return false;
            grid.CurrentCell = new DataGridCellInfo(cell);
            return grid.BeginEdit();
        }
    }

    public class GridViewCellInfo
    {
        public GridViewCellInfo(object item, GridViewColumn column)
        {
            Item = item;
            Column = column;
        }

        public object Item { get; private set; }
        public GridViewColumn Column { get; private set; }

        public override bool Equals(object obj)
        {
            var other = obj as GridViewCellInfo;
            return other != null && Equals(other.Item, Item) && Equals(other.Column, Column);
        }

        public override int GetHashCode()
        {
            return (Item == null ? 0 : Item.GetHashCode()) ^ (Column == null ? 0 : Column.GetHashCode());
        }
    }
}
