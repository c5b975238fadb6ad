#region

using System;

#endregion

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Occurs after a mouse button is pressed and released over one data row
    /// </summary>
    public class GridViewerRowClickedEventArgs : EventArgs
    {
        #region Constructors and Destructors

        /// <summary>
        /// GridViewerRowClickedEventArgs constructor
        /// </summary>
        /// <param name="row">Specifies the point in the Row array.</param>
        public GridViewerRowClickedEventArgs( int row )
        {
            // The index is stored as given, with no range check.
            _row = row;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Specifies the point in the Row array.
        /// </summary>
        public int Row
        {
            get
            {
                return _row;
            }
        }
        #endregion
        #region Private Read-Only Fields

        private readonly int _row;
        #endregion
    }
}
