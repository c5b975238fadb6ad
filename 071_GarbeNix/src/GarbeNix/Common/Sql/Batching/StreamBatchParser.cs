using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Text;

namespace GarbeNix.Common.Sql.Batching
{
    /// <summary>
    ///     A stream batch parser for large SQL files.   The only goal of this class is to try and use as
    ///     little memory as possible. This class simply returns one batch at a time as it
    ///     finds batches rather than loading the entire file first and processing it as a string.
    /// </summary>
    public class StreamBatchParser : IDisposable
    {
        private readonly string _batchSeparator;
        /// <summary>
        /// Carries across Next calls, so each StartLineNumber is counted from the start of the
        /// stream.
        /// </summary>
        private int _lineNumber;
        private TextReader _reader;

        /// <summary>
        ///     Default constructor
        /// </summary>
        public StreamBatchParser(Stream inputStream, string batchSeparator)
        {
            // The reader decodes UTF-8 unless a byte order mark says otherwise. Closing it also
            // closes inputStream, so this object owns the stream from here on.
            _reader = new StreamReader(inputStream);
            _batchSeparator = batchSeparator;
        }

        /// <summary>
        ///     DTor
        /// </summary>
        ~StreamBatchParser()
        {
            Dispose(false);
        }

        /// <summary>
        ///     closes the input stream this uses
        /// </summary>
        public void Close()
        {
            if (null != _reader)
            {
                _reader.Close();
                _reader.Dispose();
                // Clearing the field turns repeated Close or Dispose calls into no-ops.
                _reader = null;
            }
        }

        #region IDisposable Members

        /// <summary>
        ///     Dispose the object
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // The reader is already closed, so the finalizer need not run.
            GC.SuppressFinalize(this);
        }

        #endregion

        /// <summary>
        ///     Get the text of the next batch
        /// </summary>
        /// <returns>
        ///     null if eos, otherwise the next batch
        /// </returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Performance critical.")]
        public ParsedBatch Next()
        {
            StringBuilder currBatch = new StringBuilder(2048);

            int lineCount = 0;
            int batchStart = _lineNumber + 1;

            bool sqlFound = false;

            string curLine;

            // These states are local, so each call starts outside any comment, string or quoted
            // identifier.
            bool inMulti = false;
            bool inSingle = false;
            bool inDouble = false;

            while ((null != (curLine = _reader.ReadLine())))
            {
                _lineNumber++;
                lineCount++;

                bool inLine = false;

                string trimmedLine = curLine.Trim();
                // Only an exact separator line splits here. A repeat count such as "GO 5" is not
                // recognised, and that line stays in the batch text, so every batch has repetition
                // count 1.
                if (!inMulti && !inSingle && !inDouble && trimmedLine.Equals(_batchSeparator, StringComparison.OrdinalIgnoreCase))
                {
                    // The separator line is counted in lineCount for the returned batch.
                    if (sqlFound)
                    {
                        // return next batch
                        return new ParsedBatch(batchStart, currBatch.ToString(), lineCount, 1);
                    }

                    // A separator with no SQL before it discards the blank text gathered so far
                    // and restarts at the next line.
                    currBatch.Length = 0;
                    batchStart = _lineNumber + 1;
                    lineCount = 0;
                    continue;
                }

                char last = '\0';
                foreach (char c in curLine)
                {
                    char previous = last;
                    last = c;

                    // must be before '/' check since comment could be '/*/*/'
                    if ('*' == last && '/' == previous && !inSingle && !inDouble && !inLine)
                    {
                        inMulti = true;
                        currBatch.Append(last);
                        last = '\0';
                        continue;
                    }

                    if ('/' == last && '*' == previous && !inSingle && !inDouble && !inLine)
                    {
                        inMulti = false;
                        currBatch.Append(last);
                        last = '\0';
                        continue;
                    }

                    if ('-' == last && '-' == previous && !inSingle && !inDouble && !inMulti)
                    {
                        inLine = true;
                        currBatch.Append(last);
                        continue;
                    }

                    switch (last)
                    {
                        case '\'':
                            {
                                if (!inLine && !inMulti && !inDouble)
                                {
                                    inSingle = !inSingle;
                                }
                                currBatch.Append(last);
                                continue;
                            }
                        case '\"':
                            {
                                if (!inLine && !inMulti && !inSingle)
                                {
                                    inDouble = !inDouble;
                                }
                                currBatch.Append(last);
                                continue;
                            }
                        case '\n':
                        case '\r':
                            {
                                inLine = false;
                                currBatch.Append(last);
                                continue;
                            }
                    }

                    if (' ' != last)
                    {
                        sqlFound = true;
                    }

                    currBatch.Append(last);
                }

                currBatch.Append(Environment.NewLine);
            }

            // return the last batch found
            if (!sqlFound)
            {
                return null;
            }

            return new ParsedBatch(batchStart, currBatch.ToString(), lineCount, 1);
        }

        /// <summary>
        ///     Close this object, subclass destructors should call this
        ///     so this class can perform cleanup
        /// </summary>
        /// <param name="disposing">
        ///     true if coming from Dispose(),
        ///     false if coming from destructor
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            // Both disposing paths close the reader.
            Close();
        }
    }
}
