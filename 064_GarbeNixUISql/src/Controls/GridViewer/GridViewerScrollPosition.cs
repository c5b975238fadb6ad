namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Keeps track of the scroll position of the grid
    /// </summary>
    public class GridViewerScrollPosition
    {
        /// <summary>
        /// GridViewerScrollPosition constructor
        /// </summary>
        /// <param name="firstRowDisplayed"></param>
        /// <param name="horizontalScrollPercent"></param>
        public GridViewerScrollPosition( int firstRowDisplayed, float horizontalScrollPercent )
        {
            // Both values are stored unchanged; nothing here limits the percentage to any range.
            _firstRowDisplayed = firstRowDisplayed;
            _horizontalScrollPercent = horizontalScrollPercent;
        }

        #region Public Properties

        /// <summary>
        /// The first row currently displayed
        /// </summary>
        public int FirstRowDisplayed
        {
            get
            {
                return _firstRowDisplayed;
            }
        }

        /// <summary>
        /// The level of horizontal scrolling
        /// </summary>
        public float HorizontalScrollPercent
        {
            get
            {
                return _horizontalScrollPercent;
            }
        }
        #endregion

        #region Private Read-Only Fields

        private readonly int _firstRowDisplayed;
        private readonly float _horizontalScrollPercent;
        #endregion
    }
}
