/*
 * Describes which part of a grid is selected, in one of five shapes given by SelectionType: All,
 * None, a rectangular block of cells held as two corner cells, or a set of whole rows or whole
 * columns held as a sorted index list. The constructors build each shape from zero, one or two
 * GridViewerCell references, putting two cells in order so a range can be given in either
 * direction. The Change methods turn the selection into a row or column selection and apply
 * indexes to its list, while the query methods answer from the fields the current type uses.
 */
#region

using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.Common.Collections.Generic;

#endregion

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Represents interesting parts of the grid - rows/column/cells selected, or all or nothing.
    /// </summary>
    public class GridViewerSelection
    {
        /// <summary>
        /// Selection cloning constructor
        /// </summary>
        /// <param name="currentSelection"></param>
        public GridViewerSelection( GridViewerSelection currentSelection )
        {
            if ( currentSelection == null )
            {
                throw new ArgumentNullException( "currentSelection" );
            }

            // The corner cells are shared rather than copied; GridViewerCell exposes only
            // read-only coordinates, so sharing them cannot let one selection alter the other.
            _topLeftCorner = currentSelection._topLeftCorner;
            _bottomRightCorner = currentSelection._bottomRightCorner;
            SelectionType = currentSelection.SelectionType;

            // Only Row and Column selections carry an index list here, and it is copied into a new
            // list so later Change calls on the copy leave the source list untouched.
            switch ( SelectionType )
            {
                case GridViewerSelectionType.Row:
                case GridViewerSelectionType.Column:
                    _selectedIndexes = new ValueTypeSortedList<int>();
                    _selectedIndexes.AddRange( currentSelection._selectedIndexes );
                    break;
            }
        }

        /// <summary>
        /// Selection constructor for 'nothing' or 'everything' selection
        /// </summary>
        /// <param name="type"></param>
        public GridViewerSelection( GridViewerSelectionType type )
        {
            // All and None need no coordinates, so both corners and the index list stay null.
            if ( ( type == GridViewerSelectionType.All ) || ( type == GridViewerSelectionType.None ) )
            {
                SelectionType = type;
                return;
            }

            throw new ArgumentException( "Can only create an All/None selection if no cell reference is supplied",
                                         "type" );
        }

        /// <summary>
        /// Selection constructor for partial selection
        /// </summary>
        /// <param name="type"></param>
        /// <param name="cell"></param>
        public GridViewerSelection( GridViewerSelectionType type, GridViewerCell cell )
        {
            if ( cell == null )
            {
                throw new ArgumentNullException( "cell" );
            }

            SelectionType = type;

            // One cell gives a one-cell block for Cell, or a single index for Column and Row: a
            // column header at X 3 yields the column list {3}, taking X and ignoring Y.
            switch ( type )
            {
                case GridViewerSelectionType.Cell:
                    _topLeftCorner = cell;
                    _bottomRightCorner = cell;
                    break;

                case GridViewerSelectionType.Column:
                    _selectedIndexes = new ValueTypeSortedList<int>();
                    _selectedIndexes.Add( cell.X );
                    break;

                case GridViewerSelectionType.Row:
                    _selectedIndexes = new ValueTypeSortedList<int>();
                    _selectedIndexes.Add( cell.Y );
                    break;

                // All and None are rejected here; they have their own constructor.
                default:
                    throw new ArgumentException(
                        "Can only create a Column/Row/Cell selection if a single cell reference is supplied",
                        "type" );
            }
        }

        /// <summary>
        /// Selection constructor for partial selection
        /// </summary>
        /// <param name="type"></param>
        /// <param name="firstCell"></param>
        /// <param name="lastCell"></param>
        public GridViewerSelection( GridViewerSelectionType type, GridViewerCell firstCell, GridViewerCell lastCell )
        {
            if ( firstCell == null )
            {
                throw new ArgumentNullException( "firstCell" );
            }

            if ( lastCell == null )
            {
                throw new ArgumentNullException( "lastCell" );
            }

            SelectionType = type;
            // The two cells may be given in either order. For example, cells (5,2) and (1,7) give
            // minx 1, miny 2, maxx 5 and maxy 7.
            int minx = ( firstCell.X < lastCell.X ) ? firstCell.X : lastCell.X;
            int miny = ( firstCell.Y < lastCell.Y ) ? firstCell.Y : lastCell.Y;
            int maxx = ( firstCell.X > lastCell.X ) ? firstCell.X : lastCell.X;
            int maxy = ( firstCell.Y > lastCell.Y ) ? firstCell.Y : lastCell.Y;

            // Header coordinates of -1 are raised to 0 for the minimum only; if both cells have -1
            // on an axis, the minimum becomes 0 while the maximum stays -1.
            if ( miny < 0 )
            {
                miny = 0;
            }

            if ( minx < 0 )
            {
                minx = 0;
            }

            switch ( type )
            {
                case GridViewerSelectionType.Cell:
                    _topLeftCorner = new GridViewerCell( GridViewerCellType.Cell, minx, miny );
                    _bottomRightCorner = new GridViewerCell( GridViewerCellType.Cell, maxx, maxy );
                    break;

                // Every column from minx to maxx inclusive is selected; with the example above
                // that is columns 1 to 5. When minx exceeds maxx after the clamping the list stays
                // empty.
                case GridViewerSelectionType.Column:
                    _selectedIndexes = new ValueTypeSortedList<int>();

                    for ( int i = minx; i <= maxx; i++ )
                    {
                        _selectedIndexes.Add( i );
                    }

                    break;

                case GridViewerSelectionType.Row:
                    _selectedIndexes = new ValueTypeSortedList<int>();

                    for ( int i = miny; i <= maxy; i++ )
                    {
                        _selectedIndexes.Add( i );
                    }

                    break;

                default:
                    throw new ArgumentException(
                        "Can only create a Column/Row/Cell selection if a two cell references are supplied",
                        "type" );
            }
        }

        /// <summary>
        /// Bottom right selection corner
        /// </summary>
        public GridViewerCell BottomRightCorner
        {
            get
            {
                return _bottomRightCorner;
            }
        }

        /// <summary>
        /// Collection of selected column indexes
        /// </summary>
        public ValueTypeSortedList<int> SelectedColumns
        {
            // For a Column selection this returns the selection's own list, not a copy, so
            // changing it changes the selection. For a Cell selection a new list is built from the
            // left corner to the right corner inclusive, e.g. corners (1,2) and (3,5) give {1, 2,
            // 3}. All, None and Row selections return an empty list, so All reports no columns
            // here.
            get
            {
                switch ( SelectionType )
                {
                    case GridViewerSelectionType.Column:
                        return _selectedIndexes;

                    case GridViewerSelectionType.Cell:
                        {
                            ValueTypeSortedList<int> indexes = new ValueTypeSortedList<int>();

                            for ( int x = _topLeftCorner.X; x <= _bottomRightCorner.X; x ++ )
                            {
                                indexes.Add( x );
                            }

                            return indexes;
                        }

                    default:
                        return new ValueTypeSortedList<int>();
                }
            }
        }

        /// <summary>
        /// Collection of selected row indexes
        /// </summary>
        public ValueTypeSortedList<int> SelectedRows
        {
            // Mirrors SelectedColumns on the other axis: a Row selection returns its own list, a
            // Cell selection the rows between its corners inclusive (corners (1,2) and (3,5) give
            // {2, 3, 4, 5}), and every other type an empty list.
            get
            {
                switch ( SelectionType )
                {
                    case GridViewerSelectionType.Row:
                        return _selectedIndexes;

                    case GridViewerSelectionType.Cell:
                        {
                            ValueTypeSortedList<int> indexes = new ValueTypeSortedList<int>();

                            for ( int y = _topLeftCorner.Y; y <= _bottomRightCorner.Y; y ++ )
                            {
                                indexes.Add( y );
                            }

                            return indexes;
                        }

                    default:
                        return new ValueTypeSortedList<int>();
                }
            }
        }

        /// <summary>
        /// Type of selection made
        /// </summary>
        public GridViewerSelectionType SelectionType { get; private set; }

        /// <summary>
        /// Is only a single cell currently selected?
        /// </summary>
        public bool SingleCellSelected
        {
            get
            {
                // This compares cells by coordinates. Only a Cell selection can hold a single
                // cell, so Row, Column, All and None selections report false.
                return ( SelectionType == GridViewerSelectionType.Cell ) && ( _topLeftCorner == _bottomRightCorner );
            }
        }

        /// <summary>
        /// Top left corner of selection
        /// </summary>
        public GridViewerCell TopLeftCorner
        {
            get
            {
                return _topLeftCorner;
            }
        }

        /// <summary>
        /// Changes a column selection
        /// </summary>
        /// <param name="index"></param>
        public void ChangeColumn( int index )
        {
            // Any selection that is not already Column, including All or a cell block, is replaced
            // by an empty column list before the index is applied, so the result holds only
            // columns changed since then.
            if ( ( SelectionType != GridViewerSelectionType.Column ) )
            {
                _selectedIndexes = new ValueTypeSortedList<int>();
                SelectionType = GridViewerSelectionType.Column;
            }

            _selectedIndexes.Negate( index );
        }

        /// <summary>
        /// Changes a column selection
        /// </summary>
        /// <param name="firstCell"></param>
        /// <param name="lastCell"></param>
        public void ChangeColumnRange( GridViewerCell firstCell, GridViewerCell lastCell )
        {
            if ( firstCell == null )
            {
                throw new ArgumentNullException( "firstCell" );
            }

            if ( lastCell == null )
            {
                throw new ArgumentNullException( "lastCell" );
            }

            // The cells may arrive in either order; each column between them inclusive is passed
            // to Negate one at a time, so cells at X 4 and X 2 apply it to 2, 3 and 4.
            if ( SelectionType != GridViewerSelectionType.Column )
            {
                _selectedIndexes = new ValueTypeSortedList<int>();
                SelectionType = GridViewerSelectionType.Column;
            }

            int minx = ( firstCell.X < lastCell.X ) ? firstCell.X : lastCell.X;
            int maxx = ( firstCell.X > lastCell.X ) ? firstCell.X : lastCell.X;

            for ( int i = minx; i <= maxx; i++ )
            {
                _selectedIndexes.Negate( i );
            }
        }

        /// <summary>
        /// Changes a row selection
        /// </summary>
        /// <param name="index"></param>
        public void ChangeRow( int index )
        {
            // Same as ChangeColumn on the row axis: a selection that is not Row is first replaced
            // by an empty row list.
            if ( ( SelectionType != GridViewerSelectionType.Row ) )
            {
                _selectedIndexes = new ValueTypeSortedList<int>();
                SelectionType = GridViewerSelectionType.Row;
            }

            _selectedIndexes.Negate( index );
        }

        /// <summary>
        /// Changes a row selection
        /// </summary>
        /// <param name="firstCell"></param>
        /// <param name="lastCell"></param>
        public void ChangeRowRange( GridViewerCell firstCell, GridViewerCell lastCell )
        {
            if ( firstCell == null )
            {
                throw new ArgumentNullException( "firstCell" );
            }

            if ( lastCell == null )
            {
                throw new ArgumentNullException( "lastCell" );
            }

            if ( SelectionType != GridViewerSelectionType.Row )
            {
                _selectedIndexes = new ValueTypeSortedList<int>();
                SelectionType = GridViewerSelectionType.Row;
            }

            // Only the Y coordinates matter; e.g. cells at Y 6 and Y 3 apply Negate to rows 3, 4,
            // 5 and 6.
            int miny = ( firstCell.Y < lastCell.Y ) ? firstCell.Y : lastCell.Y;
            int maxy = ( firstCell.Y > lastCell.Y ) ? firstCell.Y : lastCell.Y;

            for ( int i = miny; i <= maxy; i++ )
            {
                _selectedIndexes.Negate( i );
            }
        }

        /// <summary>
        /// Determines if a cell at a given set of coordinates is selected
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x",
                          Justification = "Perfectly obvious." )]
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y",
                          Justification = "Perfectly obvious." )]
        public bool IsCellSelected( int x, int y )
        {
            // Each type answers from its own fields: Row checks y alone, Column checks x alone,
            // and Cell tests the block inclusively, so corners (1,2) and (3,5) include (3,5) but
            // not (4,5). None falls to the default and selects nothing.
            switch ( SelectionType )
            {
                case GridViewerSelectionType.All:
                    return true;

                case GridViewerSelectionType.Row:
                    return _selectedIndexes.Contains( y );

                case GridViewerSelectionType.Column:
                    return _selectedIndexes.Contains( x );

                case GridViewerSelectionType.Cell:
                    return ( ( _topLeftCorner.X <= x ) && ( _topLeftCorner.Y <= y ) && ( _bottomRightCorner.X >= x ) &&
                             ( _bottomRightCorner.Y >= y ) );

                default:
                    return false;
            }
        }

        /// <summary>
        /// Determines if a column header is selected at a given column number
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public bool IsColumnHeaderSelected( int index )
        {
            // A header counts as selected only for All or for a listed column in a Column
            // selection; a Cell block covering the whole column does not select its header.
            if ( SelectionType == GridViewerSelectionType.All )
            {
                return true;
            }

            if ( SelectionType == GridViewerSelectionType.Column )
            {
                return _selectedIndexes.Contains( index );
            }

            return false;
        }

        /// <summary>
        /// Determines if this selection is the same as another
        /// </summary>
        /// <param name="otherSelection"></param>
        /// <returns></returns>
        public bool IsEqualTo( GridViewerSelection otherSelection )
        {
            // A null argument throws rather than returning false.
            if ( otherSelection == null )
            {
                throw new ArgumentNullException( "otherSelection" );
            }

            if ( otherSelection.SelectionType != SelectionType )
            {
                return false;
            }

            // When both have index lists, they must hold the same number of indexes and every
            // index of the other must also be in this one.
            if ( _selectedIndexes != null && otherSelection._selectedIndexes != null )
            {
                if ( otherSelection._selectedIndexes.Count != _selectedIndexes.Count )
                {
                    return false;
                }

                if ( otherSelection._selectedIndexes.Any( i => !_selectedIndexes.Contains( i ) ) )
                {
                    return false;
                }
            }

            // Corners are compared with the GridViewerCell operators, which compare coordinates
            // and treat two nulls as equal, so selections without corners pass these two checks.
            if ( otherSelection._topLeftCorner != _topLeftCorner )
            {
                return false;
            }

            return otherSelection._bottomRightCorner == _bottomRightCorner;
        }

        /// <summary>
        /// Determines if a row header is selected at a given row number
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public bool IsRowHeaderSelected( int index )
        {
            // Mirrors IsColumnHeaderSelected for rows: only All, or a Row selection containing the
            // index, selects the header.
            if ( SelectionType == GridViewerSelectionType.All )
            {
                return true;
            }

            if ( SelectionType == GridViewerSelectionType.Row )
            {
                return _selectedIndexes.Contains( index );
            }

            return false;
        }
        #region Private Read-Only Fields

        /// <summary>
        /// The corners are assigned only in constructors and describe the inclusive block of a Cell
        /// selection; when built from two cells, the top-left one holds the smaller X and Y.
        /// </summary>
        private readonly GridViewerCell _bottomRightCorner;
        private readonly GridViewerCell _topLeftCorner;
        /// <summary>
        /// Holds row or column indexes for Row and Column selections; the Change methods replace it
        /// with a new list whenever they switch the type.
        /// </summary>
        private ValueTypeSortedList<int> _selectedIndexes;
        #endregion
    }
}
