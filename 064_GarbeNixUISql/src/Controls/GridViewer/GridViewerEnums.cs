/*
 * Plain enums for the grid viewer: the directions a selection can move in, the search directions,
 * the kinds of grid cell, what a selection covers, and the two vertical clipboard formats.
 */
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    public enum GridViewerSelectionMotionDirection
    {
        Up,
        Down,
        Right,
        Left
    }

    public enum SearchDirection
    {
        Down,
        Up
    }

    public enum GridViewerCellType
    {
        TopBox,
        ColumnHeader,
        RowHeader,
        Cell
    }

    public enum GridViewerSelectionType
    {
        None,
        All,
        Column,
        Row,
        Cell
    }

    public enum VerticalClipboardMode
    {
        SqlBatch,
        InClause
    }
}
