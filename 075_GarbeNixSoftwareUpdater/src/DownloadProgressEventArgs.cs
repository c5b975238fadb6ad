namespace GarbeNix.SoftwareUpdater
{
    /// <summary>
    /// Provides data for the ProgressChanged event.
    /// </summary>
    public class DownloadProgressEventArgs
    {
        /// <summary>
        /// Fields are readonly, so a subscriber cannot alter what later subscribers see for the
        /// same event.
        /// </summary>
        private readonly long _bytesReceived;
        private readonly long _totalBytesToReceive;
        private readonly int _percentage;

        /// <summary>
        /// Returns the number of bytes downloaded.
        /// </summary>
        public long BytesReceived
        {
            get
            {
                return _bytesReceived;
            }
        }

        /// <summary>
        /// Total bytes to be downloaded.
        /// </summary>
        public long TotalBytesToReceive
        {
            get
            {
                return _totalBytesToReceive;
            }
        }

        /// <summary>
        /// Gets the asynchronous task progress percentage.  This property is between 0 and 100.
        /// </summary>
        public int ProgressPercentage
        {
            get
            {
                return _percentage;
            }

        }

        #region Internal Constructor.

        /// <summary>
        /// Values are copied as given from the WebClient progress data; no range checking is done
        /// here, so the 0 to 100 bound rests on the caller.
        /// </summary>
        internal DownloadProgressEventArgs(long bytesReceived, long totalBytesToReceive, int progressPercentage)
        {
            _percentage = progressPercentage;
            _totalBytesToReceive = totalBytesToReceive;
            _bytesReceived = bytesReceived;
        }
        #endregion

    }
}
