/*
 * Holds four integer index values that callers set and read through plain get/set properties, with
 * no checking or coupling between them.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    public class OutputBufferIndexes
    {
        #region OutputBufferIndexes Members

        /// <summary>
        /// Each of the four indexes starts at -1 and keeps that value until its property setter is
        /// called.
        /// </summary>
        private int _executionResultsIndex = -1;
        private int _httpErrorCodeIndex = -1;
        private int _httpErrorCodeDescriptionIndex = -1;
        private int _errorResponseIndex = -1;
        #endregion 

        #region Constructor(s)

        public OutputBufferIndexes()
        {
        }

        #endregion 

        #region Properties
        /// <summary>
        /// Setters store any int as given, including negatives or duplicates shared with another
        /// index.
        /// </summary>
        public int ExecutionResultsIndex { get { return _executionResultsIndex; } set { _executionResultsIndex = value; } }
        public int HttpErrorCodeIndex { get { return _httpErrorCodeIndex; } set { _httpErrorCodeIndex = value; } }
        public int HttpErrorCodeDescriptionIndex { get { return _httpErrorCodeDescriptionIndex; } set { _httpErrorCodeDescriptionIndex = value; } }
        public int ErrorResponseIndex { get { return _errorResponseIndex; } set { _errorResponseIndex = value; } }

        #endregion 
    }
}
