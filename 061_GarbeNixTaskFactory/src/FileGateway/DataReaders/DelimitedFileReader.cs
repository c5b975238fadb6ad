using System;
using System.IO;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.FileGateway.DataReaders
{
    /// <summary>
    ///   A file reader that is able to read a delimited file.
    /// </summary>
    public class DelimitedFileReader : IFileReader, IDisposable
    {
        #region Fields

        /// <summary>
        /// All parsing is done by this wrapped reader. This class only forwards calls to it and
        /// disposes it.
        /// </summary>
        private readonly DelimitedReader _reader;

        #endregion

        #region Constructor

        /// <summary>
        ///   Initializes a new instance of the <see cref="DelimitedFileReader" /> class.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <param name="hasHeaders">if set to <c>true</c> [has headers].</param>
        /// <param name="columnDelimiter">The column delimiter.</param>
        /// <param name="rowDelimiter">The row delimiter.</param>
        /// <param name="quote">The quote.</param>
        public DelimitedFileReader(TextReader reader, bool hasHeaders, char columnDelimiter, char rowDelimiter, char quote)
        {
            // Header, delimiter and quote settings are fixed at construction and cannot be changed
            // afterwards.
            _reader = new DelimitedReader(reader, hasHeaders, columnDelimiter, rowDelimiter, quote);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads the next row in the file.
        /// </summary>
        /// <returns></returns>
        public bool ReadNextRecord()
        {
            return _reader.ReadNextRecord();
        }

        /// <summary>
        ///   Gets the <see cref="System.Object" /> with the specified field.
        /// </summary>
        /// <value>
        ///   The <see cref="System.Object" />.
        /// </value>
        /// <param name="field">The field.</param>
        /// <returns></returns>
        public object this[string field]
        {
            // Both indexers return values from the record the wrapped reader is currently
            // positioned on, as set by ReadNextRecord.
            get { return _reader[field]; }
        }

        /// <summary>
        /// Gets the <see cref="System.Object"/> with the specified zero-based index.
        /// </summary>
        /// <value>
        /// The <see cref="System.Object"/>.
        /// </value>
        /// <param name="index">The index.</param>
        /// <returns></returns>
        public object this[int index]
        {
            get
            {
                return _reader[index];
            }
        }

        /// <summary>
        /// Gets the field headers.
        /// </summary>
        /// <value>
        /// The get field header names.
        /// </value>
        public string[] GetColumnHeaderNames
        {
            get { return _reader.GetFieldHeaders(); }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // After an explicit Dispose, the finalizer is suppressed, so Dispose(false) never runs
            // for this instance.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="DelimitedFileReader" /> class.
        /// </summary>
        ~DelimitedFileReader()
        {
            // The finalizer passes false, so it never touches _reader. That object may already
            // have been finalized by then.
            Dispose(false);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // The wrapped reader is released only on an explicit Dispose call.
            if (disposing)
            {
                if (_reader != null)
                    _reader.Dispose();
            }
        }


        #endregion
    }
}
