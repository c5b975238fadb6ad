using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    /// <summary>
    /// Reads delimited text one record at a time. Fields are split on the column delimiter and
    /// records on the row delimiter; a field that starts with the quote character may hold both
    /// delimiters, and a doubled quote inside it stands for one quote. With a '\n' row delimiter a
    /// '\r' just before it is dropped, so CrLf files read cleanly.
    /// The field count comes from the header row, or from the first record when there is none.
    /// </summary>
    public class DelimitedReader : IDisposable
    {
        private TextReader _reader;
        private readonly bool _hasHeaders;
        private readonly char _columnDelimiter;
        private readonly char _rowDelimiter;
        private readonly char _quote;

        private bool _initialized;
        private bool _endOfData;
        private string[] _headers = new string[0];
        private int _fieldCount;
        private string[] _pendingRecord;
        private string[] _currentRecord;
        private long _currentRecordIndex = -1;

        public DelimitedReader(TextReader reader, bool hasHeaders, char columnDelimiter, char rowDelimiter, char quote)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            _reader = reader;
            _hasHeaders = hasHeaders;
            _columnDelimiter = columnDelimiter;
            _rowDelimiter = rowDelimiter;
            _quote = quote;

            DefaultParseErrorAction = ParseErrorAction.ThrowException;
            MissingFieldAction = MissingFieldAction.ParseError;
        }

        /// <summary>
        /// Raised for a malformed record when the action is RaiseEvent; the handler chooses the
        /// action through the event arguments.
        /// </summary>
        public event EventHandler<DelimitedParseErrorEventArgs> ParseError;

        public ParseErrorAction DefaultParseErrorAction { get; set; }

        public MissingFieldAction MissingFieldAction { get; set; }

        public long CurrentRecordIndex
        {
            get { return _currentRecordIndex; }
        }

        public int FieldCount
        {
            get
            {
                EnsureInitialized();
                return _fieldCount;
            }
        }

        /// <summary>
        /// The names of the header row; without one, Column_0, Column_1 ... for each field.
        /// </summary>
        public string[] GetFieldHeaders()
        {
            EnsureInitialized();
            return (string[])_headers.Clone();
        }

        public bool ReadNextRecord()
        {
            Validate(DataReaderValidations.IsNotClosed);
            EnsureInitialized();

            while (true)
            {
                string[] record;
                string rawData = null;
                string error = null;
                int errorField = 0;
                if (_pendingRecord != null)
                {
                    record = _pendingRecord;
                    _pendingRecord = null;
                }
                else
                {
                    record = ReadRecord(out rawData, out error, out errorField);
                }

                if (record == null)
                {
                    _endOfData = true;
                    _currentRecord = null;
                    return false;
                }

                _currentRecordIndex++;

                if (error != null)
                {
                    // Skipped on AdvanceToNextLine: go on with the next record.
                    HandleParseError(new MalformedDelimitedException(error, rawData, _currentRecordIndex, errorField));
                    continue;
                }

                if (record.Length == _fieldCount)
                {
                    _currentRecord = record;
                    return true;
                }

                var fittedRecord = FitToFieldCount(record);
                if (fittedRecord != null)
                {
                    _currentRecord = fittedRecord;
                    return true;
                }
            }
        }

        public string this[int field]
        {
            get
            {
                Validate(DataReaderValidations.IsInitialized | DataReaderValidations.IsNotClosed);

                if (field < 0 || field >= _currentRecord.Length)
                {
                    throw new ArgumentOutOfRangeException("field", field, "The field index is outside the record.");
                }

                return _currentRecord[field];
            }
        }

        public string this[string field]
        {
            get
            {
                Validate(DataReaderValidations.IsInitialized | DataReaderValidations.IsNotClosed);

                var index = Array.IndexOf(_headers, field);
                if (index < 0)
                {
                    throw new ArgumentException(string.Format(CultureInfo.InvariantCulture, "'{0}' is not a field of the file.", field), "field");
                }

                return this[index];
            }
        }

        public void Dispose()
        {
            if (_reader != null)
            {
                _reader.Dispose();
                _reader = null;
            }
        }

        private void Validate(DataReaderValidations validations)
        {
            if ((validations & DataReaderValidations.IsNotClosed) != 0 && _reader == null)
            {
                throw new ObjectDisposedException(GetType().Name);
            }

            if ((validations & DataReaderValidations.IsInitialized) != 0 && _currentRecord == null)
            {
                throw new InvalidOperationException(_endOfData ? "No record is left to read." : "ReadNextRecord has not been called.");
            }
        }

        /// <summary>
        /// Reads the header row, or looks ahead at the first record, to learn the field count.
        /// </summary>
        private void EnsureInitialized()
        {
            if (_initialized)
            {
                return;
            }

            Validate(DataReaderValidations.IsNotClosed);
            _initialized = true;

            string[] first;
            while (true)
            {
                string rawData;
                string error;
                int errorField;
                first = ReadRecord(out rawData, out error, out errorField);
                if (first == null)
                {
                    _headers = new string[0];
                    return;
                }

                if (error == null)
                {
                    break;
                }

                // A bad header row has the index -1; a skipped first record still counts.
                HandleParseError(new MalformedDelimitedException(error, rawData, _hasHeaders ? -1 : _currentRecordIndex + 1, errorField));
                if (!_hasHeaders)
                {
                    _currentRecordIndex++;
                }
            }

            _fieldCount = first.Length;
            if (_hasHeaders)
            {
                _headers = first;
                return;
            }

            _pendingRecord = first;
            _headers = new string[_fieldCount];
            for (var i = 0; i < _fieldCount; i++)
            {
                _headers[i] = string.Format(CultureInfo.InvariantCulture, "Column_{0}", i);
            }
        }

        /// <summary>
        /// Pads a short record or reports a record whose field count differs; returns null when
        /// the record is to be skipped.
        /// </summary>
        private string[] FitToFieldCount(string[] record)
        {
            if (record.Length < _fieldCount && MissingFieldAction != MissingFieldAction.ParseError)
            {
                var padded = new string[_fieldCount];
                Array.Copy(record, padded, record.Length);
                for (var i = record.Length; i < _fieldCount; i++)
                {
                    padded[i] = MissingFieldAction == MissingFieldAction.ReplaceByEmpty ? string.Empty : null;
                }
                return padded;
            }

            var fieldIndex = Math.Min(record.Length, _fieldCount);
            var message = string.Format(CultureInfo.InvariantCulture,
                "The record has {0} fields where {1} were expected.", record.Length, _fieldCount);
            HandleParseError(new MalformedDelimitedException(message, string.Join(_columnDelimiter.ToString(), record), _currentRecordIndex, fieldIndex));
            return null;
        }

        private void HandleParseError(MalformedDelimitedException error)
        {
            var action = DefaultParseErrorAction;

            if (action == ParseErrorAction.RaiseEvent)
            {
                var handler = ParseError;
                if (handler == null)
                {
                    throw error;
                }

                var args = new DelimitedParseErrorEventArgs(error, ParseErrorAction.ThrowException);
                handler(this, args);
                action = args.Action;
            }

            if (action != ParseErrorAction.AdvanceToNextLine)
            {
                throw error;
            }
        }

        /// <summary>
        /// Reads the fields of one record; null at the end of the data. Empty lines are skipped.
        /// For a malformed record, error tells what is wrong and errorField where.
        /// </summary>
        private string[] ReadRecord(out string rawData, out string error, out int errorField)
        {
            error = null;
            errorField = 0;

            while (true)
            {
                var raw = new StringBuilder();
                var fields = new List<string>();
                var field = new StringBuilder();
                var quoted = false;
                var afterClosingQuote = false;
                var fieldStart = true;

                int c = _reader.Read();
                if (c == -1)
                {
                    rawData = null;
                    return null;
                }

                while (true)
                {
                    if (c == -1)
                    {
                        if (quoted)
                        {
                            error = "The data ended inside a quoted field.";
                        }
                        break;
                    }

                    var ch = (char)c;

                    if (quoted)
                    {
                        raw.Append(ch);
                        if (ch == _quote)
                        {
                            if (_reader.Peek() == _quote)
                            {
                                raw.Append((char)_reader.Read());
                                field.Append(_quote);
                            }
                            else
                            {
                                quoted = false;
                                afterClosingQuote = true;
                            }
                        }
                        else
                        {
                            field.Append(ch);
                        }
                    }
                    else if (ch == _rowDelimiter)
                    {
                        break;
                    }
                    else if (ch == '\r' && _rowDelimiter == '\n' && _reader.Peek() == '\n')
                    {
                        // The '\r' of a CrLf row end.
                    }
                    else
                    {
                        raw.Append(ch);
                        if (ch == _columnDelimiter)
                        {
                            fields.Add(field.ToString());
                            field.Clear();
                            fieldStart = true;
                            afterClosingQuote = false;
                            c = _reader.Read();
                            continue;
                        }

                        if (afterClosingQuote)
                        {
                            error = string.Format(CultureInfo.InvariantCulture,
                                "Unexpected character '{0}' after the closing quote of field {1}.", ch, fields.Count);
                            SkipToRowEnd(raw);
                            break;
                        }

                        if (ch == _quote && fieldStart && _quote != '\0')
                        {
                            quoted = true;
                        }
                        else
                        {
                            field.Append(ch);
                        }
                    }

                    fieldStart = false;
                    c = _reader.Read();
                }

                rawData = raw.ToString();

                if (error != null)
                {
                    errorField = fields.Count;
                    return new string[0];
                }

                if (raw.Length == 0)
                {
                    // An empty line holds no record.
                    continue;
                }

                fields.Add(field.ToString());
                return fields.ToArray();
            }
        }

        private void SkipToRowEnd(StringBuilder raw)
        {
            int c;
            while ((c = _reader.Read()) != -1 && c != _rowDelimiter)
            {
                raw.Append((char)c);
            }
        }
    }
}
