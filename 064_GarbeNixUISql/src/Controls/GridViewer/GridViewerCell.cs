#region

using System;
using System.Diagnostics.CodeAnalysis;

#endregion

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Used to identify a cell and its coordinate in the grid. Supplying -1 for both coordinates 
    /// signifies the top left header, whereas -1 for 1 ordinate signifies a row/column header.
    /// </summary>
    public class GridViewerCell
    {
        /// <summary>
        /// Cell reference 
        /// </summary>
        /// <param name="cellType"></param>
        public GridViewerCell( GridViewerCellType cellType )
        {
            // The top-left header box is the only cell that needs no coordinate, so it is stored
            // as (-1, -1).
            if ( cellType == GridViewerCellType.TopBox )
            {
                _x = -1;
                _y = -1;
                return;
            }

            throw new ArgumentException( "CellType can only be TopBox if no co-ordinate is specified",
                                         "cellType" );
        }

        /// <summary>
        /// Cell reference
        /// </summary>
        /// <param name="cellType"></param>
        /// <param name="coordinate"></param>
        public GridViewerCell( GridViewerCellType cellType, int coordinate )
        {
            // A single coordinate places a header: a column header keeps X and takes Y = -1, a row
            // header keeps Y and takes X = -1.
            switch ( cellType )
            {
                case GridViewerCellType.ColumnHeader:
                    _x = coordinate;
                    _y = -1;
                    return;
                case GridViewerCellType.RowHeader:
                    _x = -1;
                    _y = coordinate;
                    return;
                default:
                    throw new ArgumentException(
                        "CellType can only be ColumnHeader or RowHeader if only 1 co-ordinate is specified",
                        "cellType" );
            }
        }

        /// <summary>
        /// Cell reference
        /// </summary>
        /// <param name="cellType"></param>
        /// <param name="xCoordinate"></param>
        /// <param name="yCoordinate"></param>
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x",
                          Justification = "Spelling is correct." )]
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y",
                          Justification = "Spelling is correct." )]
        public GridViewerCell( GridViewerCellType cellType, int xCoordinate, int yCoordinate )
        {
            // Both coordinates are stored as given; a negative value here makes CellType report a
            // header instead of Cell.
            if ( cellType == GridViewerCellType.Cell )
            {
                _x = xCoordinate;
                _y = yCoordinate;
                return;
            }

            throw new ArgumentException( "CellType can only be Cell if 2 ordinates are specified",
                                         "cellType" );
        }

        /// <summary>
        /// Retrieves the type of cell this represents
        /// </summary>
        public GridViewerCellType CellType
        {
            get
            {
                // The type is derived from the signs alone, never stored: X < 0 means row header
                // or top box, and Y < 0 then picks the top box.
                if ( _x < 0 )
                {
                    return _y >= 0
                               ? GridViewerCellType.RowHeader
                               : GridViewerCellType.TopBox;
                }

                // Any negative Y with a non-negative X reads as a column header, e.g. (3, -1) and
                // (3, -5) both report ColumnHeader.
                return _y >= 0
                           ? GridViewerCellType.Cell
                           : GridViewerCellType.ColumnHeader;
            }
        }

        /// <summary>
        /// X coordinate in the grid
        /// </summary>
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "X",
                          Justification = "Co-ordinate." )]
        public int X
        {
            get
            {
                return _x;
            }
        }

        /// <summary>
        /// Y coordinate in the grid
        /// </summary>
        [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Y",
                          Justification = "Co-ordinate." )]
        public int Y
        {
            get
            {
                return _y;
            }
        }

        /// <summary>
        /// Compares 2 cells for difference
        /// </summary>
        /// <param name="cell1"></param>
        /// <param name="cell2"></param>
        /// <returns></returns>
        public static bool operator !=( GridViewerCell cell1, GridViewerCell cell2 )
        {
            // Equals also covers null operands, so two null references compare equal here.
            return !Equals( cell1, cell2 );
        }

        /// <summary>
        /// Compares 2 cells for equality
        /// </summary>
        /// <param name="cell1"></param>
        /// <param name="cell2"></param>
        /// <returns></returns>
        public static bool operator ==( GridViewerCell cell1, GridViewerCell cell2 )
        {
            // The static Equals is called rather than ==, which would recurse back into this
            // operator.
            return Equals( cell1, cell2 );
        }

        /// <summary>
        /// When overridden in a derived class, determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// true if the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>; otherwise, false.
        /// </returns>
        /// <param name="obj">The <see cref="T:System.Object"/> to compare with the current <see cref="T:System.Object"/>. </param>
        /// <filterpriority>2</filterpriority>
        public override bool Equals( object obj )
        {
            if ( obj == null )
            {
                return false;
            }

            GridViewerCell other = obj as GridViewerCell;

            if ( other == null )
            {
                return false;
            }

            // Cells are equal by value: the same X and Y, whatever constructor built them.
            if ( other._x != _x )
            {
                return false;
            }

            if ( other._y != _y )
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Serves as a hash function for a particular type, suitable for use in hashing algorithms and data structures like a hash table.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override int GetHashCode()
        {
            // Equal cells give equal hashes, but mirrored cells collide, e.g. (2, 5) and (5, 2)
            // both hash to 7.
            return _x ^ _y;
        }

        #region Private Read-Only Fields

        private readonly int _x;
        private readonly int _y;

        #endregion
    }
}
