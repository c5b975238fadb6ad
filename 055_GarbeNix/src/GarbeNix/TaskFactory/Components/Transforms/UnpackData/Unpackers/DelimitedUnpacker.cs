#region Using Statements
using System;
using System.Collections.Generic;
using System.IO;

using GarbeNix.TaskFactory.DelimitedFileReader;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// An IUnpacker for delimited data.
    /// </summary>
    public class DelimitedUnpacker : IUnpacker
    {
        /// <summary>
        /// The default quote character.
        /// </summary>
        public const char DefaultQuote = '"';

        /// <summary>
        /// The map of column names to indexes.
        /// </summary>
        private readonly Dictionary<string, int> columnIndexes;

        /// <summary>
        /// The column delimiter.
        /// </summary>
        private readonly char columnDelimiter;

        /// <summary>
        /// The row delimiter.
        /// </summary>
        private readonly char rowDelimiter;

        /// <summary>
        /// A boolean indicating whether the data contains headers.
        /// </summary>
        private readonly bool ignoreFirstLine;

        /// <summary>
        /// THe character to use as a quote character.
        /// </summary>
        private readonly char quoteCharacter;

        /// <summary>
        /// The default DelimitedUnpacker constructor.
        /// </summary>
        /// <param name="columnIndexes">A map of column names to column indexes. This cannot be null, but can be empty.</param>
        /// <param name="columnDelimiter">The column delimiter.</param>
        /// <param name="rowDelimiter">The row delimiter.</param>
        /// <param name="ignoreFirstLine">Boolean indicating whether the user wants to use the first line of values as headers and ignores it in the data.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="columnIndexes"/> null</para></exception>
        public DelimitedUnpacker(Dictionary<string, int> columnIndexes, char columnDelimiter, char rowDelimiter, bool ignoreFirstLine)
            : this(columnIndexes, columnDelimiter, rowDelimiter, ignoreFirstLine, DefaultQuote)
        {
        }

        /// <summary>
        /// The default DelimitedUnpacker constructor.
        /// </summary>
        /// <param name="columnIndexes">A map of column names to column indexes. This cannot be null, but can be empty.</param>
        /// <param name="columnDelimiter">The column delimiter.</param>
        /// <param name="rowDelimiter">The row delimiter.</param>
        /// <param name="ignoreFirstLine">Boolean indicating whether the user wants to use the first line of values as headers and ignores it in the data.</param>
        /// <param name="quoteCharacter">The quote character.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="columnIndexes"/> null</para></exception>
        public DelimitedUnpacker(Dictionary<string, int> columnIndexes, char columnDelimiter, char rowDelimiter, bool ignoreFirstLine, char quoteCharacter)
        {
            if (columnIndexes == null)
            {
                throw new ArgumentNullException("columnIndexes");
            }

            this.columnIndexes = columnIndexes;
            this.columnDelimiter = columnDelimiter;
            this.rowDelimiter = rowDelimiter;
            this.ignoreFirstLine = ignoreFirstLine;
            this.quoteCharacter = quoteCharacter;
        }

        /// <summary>
        /// Unpacks the given data.
        /// </summary>
        /// <param name="packedData">The packed data.</param>
        /// <returns>A list of dictionaries where they key is the column name and the value is the respective value for the column.</returns>
        /// <exception cref="GarbeNix.TaskFactory.DelimitedFileReader.MalformedDelimitedException"><para>The packed data is malformed.</para></exception>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            var ret = new List<Dictionary<string, object>>();

            // A null packedData makes the StringReader constructor throw ArgumentNullException.
            using (var reader = new StringReader(packedData))
            using (var delimited = new DelimitedReader(reader, ignoreFirstLine, columnDelimiter, rowDelimiter, quoteCharacter))
            {
                // Headers, quoting and both delimiters are handled by the reader; each record read
                // becomes one dictionary.
                while (delimited.ReadNextRecord())
                {
                    ret.Add(GetRowDictionary(delimited));
                }
            }

            return ret;
        }

        /// <summary>
        /// Gets a dictionary of the columns and values for the current row.
        /// </summary>
        /// <param name="reader">The DelimitedReader instance.</param>
        /// <returns>A dictionary where the key is the column name and the value is the value for the row.</returns>
        private Dictionary<string, object> GetRowDictionary(DelimitedReader reader)
        {
            // Values are keyed by output column name using the configured packed data column
            // indexes.
            var ret = new Dictionary<string, object>();
            
            try
            {
                // Any exception, for example a row shorter than a configured index, ends the loop
                // early and is passed on to the caller.
                foreach (var pair in columnIndexes)
                {
                    ret.Add(pair.Key, reader[pair.Value]);
                }
            }
            catch (Exception)
            {
                throw;
            }

            return ret;
        }
    }
}
