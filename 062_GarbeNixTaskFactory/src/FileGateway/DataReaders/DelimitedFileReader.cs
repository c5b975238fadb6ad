/*
 * Adapts the shared DelimitedReader to the IFileReader interface, so validators can step through
 * records and fetch fields by column name or index without depending on the parser. Every member
 * forwards to the wrapped reader, which this class creates.
 */
using System;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.FileGateway.DataReaders
{
    public class DelimitedFileReader : IFileReader
    {
        private readonly DelimitedReader _delimitedReader;

        /// <summary>
        /// The TextReader goes straight to the inner reader; disposing this object disposes that
        /// inner reader.
        /// </summary>
        public DelimitedFileReader(System.IO.TextReader reader, bool hasHeaders, char columnDelimiter, char rowDelimiter, char quote)
        {
            _delimitedReader = new DelimitedReader(reader, hasHeaders, columnDelimiter, rowDelimiter, quote);
        }

        public bool ReadNextRecord()
        {
            return _delimitedReader.ReadNextRecord();
        }

        public object this[string field]
        {
            get { return _delimitedReader[field]; }
        }

        public object this[int index]
        {
            get { return _delimitedReader[index]; }
        }

        public string[] GetColumnHeaderNames
        {
            get { return _delimitedReader.GetFieldHeaders(); }
        }

        #region IDisposable

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~DelimitedFileReader()
        {
            Dispose(false);
        }

        /// <summary>
        /// On the finalizer path disposing is false and nothing is touched, because the inner
        /// reader is a managed object that may already have been finalized; only an explicit
        /// Dispose releases it.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposing)
            {
                return;
            }

            DelimitedReader reader = _delimitedReader;
            if (reader == null)
            {
                return;
            }

            reader.Dispose();
        }
        #endregion //IDisposable
    }
}
