using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Reads the rows of a delimited file as lists of field values. A field that starts with the
    /// quote may hold delimiters, line breaks and doubled quotes; a quote of '\0' turns quoting off.
    /// Each enumeration opens a new reader from the factory.
    /// </summary>
    internal class DelimitedFileReader : IEnumerable<IList<string>> {
        private readonly char _delimiter;
        private readonly char _quote;
        private readonly Func<TextReader> _textReaderFactory;

        public DelimitedFileReader(char delimiter, char quote, Func<TextReader> textReaderFactory) {
            if (textReaderFactory == null) {
                throw new ArgumentNullException(nameof(textReaderFactory));
            }

            _delimiter = delimiter;
            _quote = quote;
            _textReaderFactory = textReaderFactory;
        }

        public IEnumerator<IList<string>> GetEnumerator() {
            using (var reader = _textReaderFactory()) {
                IList<string> row;
                while ((row = ReadRow(reader)) != null) {
                    yield return row;
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }

        private IList<string> ReadRow(TextReader reader) {
            var c = reader.Read();
            if (c == -1) {
                return null;
            }

            var fields = new List<string>();
            var field = new StringBuilder();
            var quoted = false;
            var fieldStart = true;
            while (true) {
                // An unterminated quoted field ends at the end of the input.
                if (c == -1) {
                    fields.Add(field.ToString());
                    return fields;
                }

                if (quoted) {
                    if (c == _quote) {
                        if (reader.Peek() == _quote) {
                            field.Append(_quote);
                            reader.Read();
                        }
                        else {
                            quoted = false;
                        }
                    }
                    else {
                        field.Append((char) c);
                    }
                }
                else if (c == '\r' || c == '\n') {
                    if (c == '\r' && reader.Peek() == '\n') {
                        reader.Read();
                    }

                    fields.Add(field.ToString());
                    return fields;
                }
                else if (c == _delimiter) {
                    fields.Add(field.ToString());
                    field.Clear();
                    fieldStart = true;
                    c = reader.Read();
                    continue;
                }
                else if (c == _quote && fieldStart && _quote != '\0') {
                    quoted = true;
                }
                else {
                    field.Append((char) c);
                }

                fieldStart = false;
                c = reader.Read();
            }
        }
    }
}
