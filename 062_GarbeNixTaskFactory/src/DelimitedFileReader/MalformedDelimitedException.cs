using System;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    /// <summary>
    /// Raised by DelimitedReader for a record it cannot parse; carries the record's raw text and
    /// where in it the reader stopped.
    /// </summary>
    [Serializable]
    public class MalformedDelimitedException : Exception
    {
        public MalformedDelimitedException(string message, string rawData, long currentRecordIndex, int currentFieldIndex)
            : base(message)
        {
            RawData = rawData;
            CurrentRecordIndex = currentRecordIndex;
            CurrentFieldIndex = currentFieldIndex;
        }

        /// <summary>
        /// The text of the record as far as it was read.
        /// </summary>
        public string RawData { get; private set; }

        /// <summary>
        /// Zero-based index of the data record (the header row is not counted).
        /// </summary>
        public long CurrentRecordIndex { get; private set; }

        /// <summary>
        /// Zero-based index of the field the error was found in.
        /// </summary>
        public int CurrentFieldIndex { get; private set; }
    }
}
