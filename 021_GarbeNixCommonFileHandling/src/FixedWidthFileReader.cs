using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Reads the rows of a fixed-width file as lists of field values cut by the column widths, in
    /// column order. Values are trimmed of their padding. Each enumeration opens a new reader from
    /// the factory.
    /// </summary>
    internal class FixedWidthFileReader : IEnumerable<IList<string>> {
        private readonly IList<int> _widths;
        private readonly Func<TextReader> _textReaderFactory;
        private readonly FlatFileType _fileType;

        public FixedWidthFileReader(IList<int> widths, Func<TextReader> textReaderFactory, FlatFileType fileType) {
            if (widths == null) {
                throw new ArgumentNullException(nameof(widths));
            }

            if (textReaderFactory == null) {
                throw new ArgumentNullException(nameof(textReaderFactory));
            }

            _widths = widths;
            _textReaderFactory = textReaderFactory;
            _fileType = fileType;
        }

        public IEnumerator<IList<string>> GetEnumerator() {
            using (var reader = _textReaderFactory()) {
                if (_fileType == FlatFileType.FixedWidthWithoutLineBreaks) {
                    // Rows follow each other directly, so each row is the sum of the widths long.
                    var rowLength = _widths.Sum();
                    if (rowLength <= 0) {
                        yield break;
                    }

                    var buffer = new char[rowLength];
                    int read;
                    while ((read = reader.ReadBlock(buffer, 0, rowLength)) > 0) {
                        yield return Split(new string(buffer, 0, read), false);
                    }
                }
                else {
                    string line;
                    while ((line = reader.ReadLine()) != null) {
                        yield return Split(line, _fileType == FlatFileType.RaggedRight);
                    }
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }

        /// <summary>
        /// Cuts one row into its fields. A row shorter than the widths gives empty trailing fields;
        /// in a ragged-right row the last field takes the rest of the line.
        /// </summary>
        private IList<string> Split(string row, bool lastTakesRest) {
            var fields = new List<string>(_widths.Count);
            var position = 0;
            for (var i = 0; i < _widths.Count; i++) {
                var start = Math.Min(position, row.Length);
                var length = lastTakesRest && i == _widths.Count - 1
                                 ? row.Length - start
                                 : Math.Min(_widths[i], row.Length - start);
                fields.Add(row.Substring(start, length).Trim());
                position += _widths[i];
            }

            return fields;
        }
    }
}
