/*
 * Splits delimited text into rows, one dictionary per record, where each configured column name
 * maps to the field at its index in that record. A DelimitedReader over a StringReader does the
 * parsing, using the given column and row delimiters, the quote character and an optional skip of
 * the first line. Malformed input reaches the caller as an exception.
 */
using System;
using System.Collections.Generic;

using System.IO;

using GarbeNix.TaskFactory.DelimitedFileReader;

using GarbeNix.TaskFactory.Components.Transforms.UnpackData;


namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    public class DelimitedUnpacker : IUnpacker
    {
        private readonly bool _ignoreFirstLine;
        private readonly char _columnDelimiter;
        private readonly char _rowDelimiter;
        private readonly Dictionary<string, int> _columnIndexes;
        private readonly char _quoteCharacter;

        public const char DefaultQuote = '"';

        /// <summary>
        /// Uses a double quote as the quote character.
        /// </summary>
        public DelimitedUnpacker(Dictionary<string, int> columnIndexes, char columnDelimiter, char rowDelimiter, bool ignoreFirstLine):this(columnIndexes, columnDelimiter, rowDelimiter, ignoreFirstLine, DefaultQuote)
        {
            
        }

        public DelimitedUnpacker(Dictionary<string, int> columnIndexes, char columnDelimiter, char rowDelimiter, bool ignoreFirstLine, char quoteCharacter)
        {
            // An empty map is allowed and gives one empty dictionary per record.
            if (columnIndexes == null)
            {
                throw new ArgumentNullException("columnIndexes");
            }
            _columnIndexes = columnIndexes;
            _columnDelimiter = columnDelimiter;
            _rowDelimiter = rowDelimiter;
            _ignoreFirstLine = ignoreFirstLine;
            _quoteCharacter = quoteCharacter;
        }

        public List<Dictionary<string, object>> UnpackData(string packedData)
        {

            var unpackedData = new List<Dictionary<string, object>>(); 
            // A null input makes the StringReader constructor throw ArgumentNullException.
            using (StringReader packedReader = new StringReader(packedData))
            {
                using(DelimitedReader reader = new DelimitedReader( packedReader, _ignoreFirstLine, _columnDelimiter, _rowDelimiter, _quoteCharacter))
                {
                    try
                    {
                            // Records are added in the order they are read, so the output list
                            // keeps the input's record order.
                            while (reader.ReadNextRecord())
                            {
                                var row = ProcessSingleLine(reader);
                                unpackedData.Add(row);
                            }
                    }
                    catch (MalformedDelimitedException)
                    {
                        throw;
                    }
                }
            }
            return unpackedData;
        }

        /// <summary>
        /// If reading a field throws (for example, a record with fewer fields than an index), the
        /// exception is passed on to the caller.
        /// </summary>
        private Dictionary<string, object> ProcessSingleLine(DelimitedReader reader)
        {
            var dictionary = new Dictionary<string, object>();
            try
            {
                foreach (var keyValuePair in _columnIndexes)
                {
                    dictionary.Add(keyValuePair.Key, reader[keyValuePair.Value]);
                }
                return dictionary;
            }
            catch (Exception)
            {
                throw;
            }

            return dictionary;
        }
    }
}
