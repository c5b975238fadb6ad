// Stand-in for LumenWorks.Framework.IO.Csv.CsvReader (the LumenWorks fast CSV reader): reads
// comma separated records with double-quoted fields, an optional header record, and the
// missing-field and parse-error choices its callers set.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace LumenWorks.Framework.IO.Csv
{
    /// <summary>What to do when a record cannot be parsed.</summary>
    public enum ParseErrorAction
    {
        RaiseEvent = 0,
        AdvanceToNextLine = 1,
        ThrowException = 2,
    }

    /// <summary>What to do when a record has fewer fields than the header.</summary>
    public enum MissingFieldAction
    {
        ParseError = 0,
        ReplaceByEmpty = 1,
        ReplaceByNull = 2,
    }

    /// <summary>Thrown when a record is malformed and the parse error action is to throw.</summary>
    [Serializable]
    public class MalformedCsvException : Exception
    {
        public MalformedCsvException(string message, long currentRecordIndex)
            : base(message)
        {
            CurrentRecordIndex = currentRecordIndex;
        }

        public long CurrentRecordIndex { get; private set; }
    }

    /// <summary>Reads CSV records one at a time from a text reader.</summary>
    public class CsvReader : IEnumerable<string[]>, IDisposable
    {
        public const char DefaultDelimiter = ',';
        public const char DefaultQuote = '"';
        public const char DefaultComment = '#';

        private readonly bool _hasHeaders;
        private TextReader _reader;
        private string[] _headers;
        private string[] _current;
        private string[] _pending;
        private bool _initialized;
        private int _fieldCount;
        private long _recordIndex = -1;

        public CsvReader(TextReader reader, bool hasHeaders)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            _reader = reader;
            _hasHeaders = hasHeaders;
            DefaultParseErrorAction = ParseErrorAction.RaiseEvent;
            MissingFieldAction = MissingFieldAction.ParseError;
        }

        public ParseErrorAction DefaultParseErrorAction { get; set; }

        public MissingFieldAction MissingFieldAction { get; set; }

        public long CurrentRecordIndex
        {
            get { return _recordIndex; }
        }

        public int FieldCount
        {
            get
            {
                EnsureInitialized();
                return _fieldCount;
            }
        }

        public bool HasHeaders
        {
            get { return _hasHeaders; }
        }

        public string this[int field]
        {
            get
            {
                if (_current == null)
                {
                    throw new InvalidOperationException("No current record.");
                }

                if (field < 0 || field >= _current.Length)
                {
                    throw new ArgumentOutOfRangeException("field", field, "Field index is out of range.");
                }

                return _current[field];
            }
        }

        public string this[string field]
        {
            get
            {
                var index = GetFieldIndex(field);
                if (index < 0)
                {
                    throw new ArgumentException("'" + field + "' field header not found.", "field");
                }

                return this[index];
            }
        }

        public string[] GetFieldHeaders()
        {
            EnsureInitialized();
            return _headers == null ? new string[0] : (string[])_headers.Clone();
        }

        public int GetFieldIndex(string header)
        {
            EnsureInitialized();
            if (_headers == null)
            {
                return -1;
            }

            for (var i = 0; i < _headers.Length; i++)
            {
                if (string.Equals(_headers[i], header, StringComparison.CurrentCultureIgnoreCase))
                {
                    return i;
                }
            }

            return -1;
        }

        /// <summary>Moves to the next record; false at the end of the data.</summary>
        public bool ReadNextRecord()
        {
            EnsureInitialized();
            while (true)
            {
                string[] record;
                if (_pending != null)
                {
                    record = _pending;
                    _pending = null;
                }
                else
                {
                    record = ReadRecord();
                }

                if (record == null)
                {
                    _current = null;
                    return false;
                }

                _recordIndex++;
                string error;
                record = Fit(record, out error);
                if (error == null)
                {
                    _current = record;
                    return true;
                }

                if (DefaultParseErrorAction != ParseErrorAction.AdvanceToNextLine)
                {
                    throw new MalformedCsvException(error, _recordIndex);
                }
            }
        }

        public void CopyCurrentRecordTo(string[] array)
        {
            if (_current == null)
            {
                throw new InvalidOperationException("No current record.");
            }

            Array.Copy(_current, array, Math.Min(array.Length, _current.Length));
        }

        public RecordEnumerator GetEnumerator()
        {
            return new RecordEnumerator(this);
        }

        IEnumerator<string[]> IEnumerable<string[]>.GetEnumerator()
        {
            return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Dispose()
        {
            if (_reader != null)
            {
                _reader.Dispose();
                _reader = null;
            }
        }

        private void EnsureInitialized()
        {
            if (_initialized)
            {
                return;
            }

            _initialized = true;
            var first = ReadRecord();
            if (first == null)
            {
                _fieldCount = 0;
                return;
            }

            _fieldCount = first.Length;
            if (_hasHeaders)
            {
                _headers = first;
            }
            else
            {
                _pending = first;
            }
        }

        /// <summary>Gives the record the field count of the file, or the reason it can't have it.</summary>
        private string[] Fit(string[] record, out string error)
        {
            error = null;
            if (record.Length > _fieldCount)
            {
                error = string.Format(CultureInfo.InvariantCulture, "Record {0} has {1} fields, more than the {2} expected.", _recordIndex, record.Length, _fieldCount);
                return record;
            }

            if (record.Length == _fieldCount)
            {
                return record;
            }

            if (MissingFieldAction == MissingFieldAction.ParseError)
            {
                error = string.Format(CultureInfo.InvariantCulture, "Record {0} has {1} fields, fewer than the {2} expected.", _recordIndex, record.Length, _fieldCount);
                return record;
            }

            var filled = new string[_fieldCount];
            Array.Copy(record, filled, record.Length);
            for (var i = record.Length; i < _fieldCount; i++)
            {
                filled[i] = MissingFieldAction == MissingFieldAction.ReplaceByEmpty ? string.Empty : null;
            }

            return filled;
        }

        /// <summary>
        /// Reads one record, skipping blank and comment lines. Quoted fields may hold delimiters,
        /// line breaks and doubled quotes; unquoted fields are trimmed. Null at the end of the data.
        /// </summary>
        private string[] ReadRecord()
        {
            if (_reader == null)
            {
                throw new ObjectDisposedException("CsvReader");
            }

            string line;
            do
            {
                line = _reader.ReadLine();
                if (line == null)
                {
                    return null;
                }
            }
            while (line.Trim().Length == 0 || line[0] == DefaultComment);

            var fields = new List<string>();
            var field = new StringBuilder();
            var position = 0;
            while (true)
            {
                // Skip leading spaces of the field.
                while (position < line.Length && (line[position] == ' ' || line[position] == '\t') && line[position] != DefaultDelimiter)
                {
                    position++;
                }

                if (position < line.Length && line[position] == DefaultQuote)
                {
                    position++;
                    while (true)
                    {
                        if (position >= line.Length)
                        {
                            var next = _reader.ReadLine();
                            if (next == null)
                            {
                                return Malformed("A quoted field is not closed at the end of the data.", fields, field);
                            }

                            field.Append('\n');
                            line = next;
                            position = 0;
                            continue;
                        }

                        var c = line[position++];
                        if (c == DefaultQuote)
                        {
                            if (position < line.Length && line[position] == DefaultQuote)
                            {
                                field.Append(DefaultQuote);
                                position++;
                                continue;
                            }

                            break;
                        }

                        field.Append(c);
                    }

                    // Only spaces may follow the closing quote before the delimiter.
                    while (position < line.Length && line[position] != DefaultDelimiter)
                    {
                        if (!char.IsWhiteSpace(line[position]))
                        {
                            return Malformed("Text follows the closing quote of a field.", fields, field);
                        }

                        position++;
                    }

                    fields.Add(field.ToString());
                }
                else
                {
                    var end = line.IndexOf(DefaultDelimiter, position);
                    if (end < 0)
                    {
                        end = line.Length;
                    }

                    fields.Add(line.Substring(position, end - position).Trim());
                    position = end;
                }

                field.Clear();
                if (position >= line.Length)
                {
                    return fields.ToArray();
                }

                // Step over the delimiter.
                position++;
                if (position >= line.Length)
                {
                    fields.Add(string.Empty);
                    return fields.ToArray();
                }
            }
        }

        private string[] Malformed(string message, List<string> fields, StringBuilder field)
        {
            if (DefaultParseErrorAction == ParseErrorAction.AdvanceToNextLine)
            {
                return ReadRecord();
            }

            throw new MalformedCsvException(message, _recordIndex + 1);
        }

        /// <summary>Enumerates the records of a reader; Current is the record just read.</summary>
        public sealed class RecordEnumerator : IEnumerator<string[]>
        {
            private CsvReader _reader;

            public RecordEnumerator(CsvReader reader)
            {
                if (reader == null)
                {
                    throw new ArgumentNullException("reader");
                }

                _reader = reader;
            }

            public string[] Current { get; private set; }

            object IEnumerator.Current
            {
                get { return Current; }
            }

            public bool MoveNext()
            {
                if (_reader != null && _reader.ReadNextRecord())
                {
                    Current = (string[])_reader._current.Clone();
                    return true;
                }

                Current = null;
                return false;
            }

            public void Reset()
            {
                throw new NotSupportedException("Cannot reset a CSV reader.");
            }

            public void Dispose()
            {
                _reader = null;
                Current = null;
            }
        }
    }
}
