using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using AggregatorImplementations;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// This class encapsulates all of the logic around logging differences.
    /// </summary>
    public class DifferenceLogger : DifferenceLogBase, IDifferenceLogger, IDisposable
    {
        public const int DifferenceRowDescriptionLimitMin = 0;

        public const int DifferenceRowDescriptionLimitMax = 50;

        public const int DifferenceRowDescriptionLimitDefault = 10;

        private const string KeyValueFormat = "[{0}: {1}]";

        private const string NullValue = "<null>";

        private FileStream _fileStream;

        private BinaryWriter _writer;
        
        private string _dataFileName;

        private bool _disposed;

        private readonly List<string> _leftOnlyRowDescriptions = new List<string>();

        private readonly List<string> _rightOnlyRowDescriptions = new List<string>();

        private readonly List<string> _differentRowKeyDescriptions = new List<string>();
        
        private readonly List<string> _differentRowValueDescriptions = new List<string>();

        private int _differenceRowDescriptionLimit;

        public DifferenceLogger(ComparisonManifest manifest, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
            : base(manifest, leftTypeHandlers, rightTypeHandlers)
        {
            DifferenceRowDescriptionLimit = DifferenceRowDescriptionLimitDefault;
        }

        public DifferenceLogger(ComparisonManifest manifest, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers, int differenceRowDescriptionLimit)
            : base(manifest, leftTypeHandlers, rightTypeHandlers)
        {
            DifferenceRowDescriptionLimit = differenceRowDescriptionLimit;
        }

        /// <summary>
        /// Writes a row pair and any differences into the logger.
        /// </summary>
        public void WriteRowPair(GridRowPair rowPair, ValueComparisonResult result)
        {
            if (rowPair == null)
            {
                throw new ArgumentNullException("rowPair");
            }

            if (_writer == null)
            {
                throw new InvalidOperationException("Writing has not been started.");
            }

            // Header precedes the serialized pair so a reader can tell row pairs from aggregation
            // results in the stream; counts are updated after writing, so every pair is logged
            // even when its description is dropped by the limit.
            _writer.Write(RowPairHeader);
            rowPair.Serialize (_writer, LeftTypeHandlers, RightTypeHandlers);

            // A pair with no left row is right-only. These checks return early, so one-sided rows
            // are never counted as different and never reach the value comparison, which reads
            // both rows.
            if (rowPair.LeftRow == null)
            {
                RightOnlyRows++;
                AddRowKeysDescription(_rightOnlyRowDescriptions, rowPair.RightRow, rowPair.RightRowNumber, 
                                      Manifest.KeyColumnMappings.Select(x => x.RightColumnIndex));
                return;
            }
            
            if (rowPair.RightRow == null)
            {
                LeftOnlyRows++;
                AddRowKeysDescription(_leftOnlyRowDescriptions, rowPair.LeftRow, rowPair.LeftRowNumber, 
                                      Manifest.KeyColumnMappings.Select(x => x.LeftColumnIndex));
                return;
            }

            // Only NotEqual increments the count, and the key and value descriptions below are
            // attempted only for such pairs. The value description adds nothing when no mapped
            // column compares NotEqual.
            if (result != ValueComparisonResult.NotEqual)
            {
                return;
            }

            DifferentRows++;

            // Row number -1 suppresses the "Row n:" prefix, so different-row key descriptions list
            // key values only.
            AddRowKeysDescription(_differentRowKeyDescriptions, rowPair.LeftRow, -1, 
                                  Manifest.KeyColumnMappings.Select(x => x.LeftColumnIndex));
            AddRowValuesDescription(_differentRowValueDescriptions, rowPair, Manifest);
        }

        /// <summary>
        /// Adds a list of key descriptions from a left or right row.
        /// </summary>
        private void AddRowKeysDescription(ICollection<string> targetList, IGridRow row, int rowNumber, IEnumerable<int> keyColumnIndices)
        {
            // Once the list holds DifferenceRowDescriptionLimit entries, further rows are counted
            // but not described. With a limit of 0 nothing is ever described.
            if (targetList.Count >= DifferenceRowDescriptionLimit)
            {
                return;
            }

            // Null cells become "<null>", as does a value whose ToString returns null. A manifest
            // with no key columns yields no description at all.
            var keys = keyColumnIndices.Select(x => row[x]).Select(x => (x != null ? x.ToString() : null) ?? NullValue).ToList();
            if (!keys.Any())
            {
                return;
            }

            var desc = keys.Aggregate((x, y) => x + ", " + y);
            // Example: keys 7 and "A" with row number 12 give "Row 12: 7, A".
            desc = rowNumber < 0 ? desc : string.Format(CultureInfo.CurrentCulture, "Row {0}: {1}", rowNumber, desc);
            targetList.Add(desc);
        }

        /// <summary>
        /// Takes a left and right row and adds a description of the comparison mismatches to the provided collection.
        /// </summary>
        private void AddRowValuesDescription(ICollection<string> targetList, GridRowPair rowPair, ComparisonManifest manifest)
        {
            // Same cap as for key descriptions, applied to this list independently.
            if (targetList.Count >= DifferenceRowDescriptionLimit)
            {
                return;
            }

            var mismatchedValues = GetMismatchedValues(rowPair, manifest, LeftTypeHandlers, RightTypeHandlers);
            if (!mismatchedValues.Any())
            {
                return;
            }

            var keys = manifest.KeyColumnMappings.Select(x => x.LeftColumnIndex).Select(x => rowPair.LeftRow[x]).Select(x => (x != null ? x.ToString() : null) ?? NullValue).ToList();
            // Falls back to the unknown-key text when the manifest has no key columns, since
            // Aggregate throws on an empty sequence.
            var keyDescription = keys.Any() ? string.Format(CultureInfo.CurrentCulture, ResourceStrings.DifferenceLogger_AddRowValuesDescription_Row_with_key_s___0_, keys.Aggregate((x, y) => x + ", " + y)) : ResourceStrings.DifferenceLogger_AddRowValuesDescription_Row_with_unknown_key_s_;
            // Both summaries join the same mismatches in mapping order, so the nth left entry
            // pairs with the nth right entry. mismatchedValues is known to be non-empty here, so
            // Aggregate has at least one element.
            var leftSummary = string.Format(CultureInfo.CurrentCulture, "Row {0}: {1}", rowPair.LeftRowNumber, mismatchedValues.Select(x => x.Item1).Aggregate((x, y) => x + ", " + y));
            var rightSummary = string.Format(CultureInfo.CurrentCulture, "Row {0}: {1}", rowPair.RightRowNumber, mismatchedValues.Select(x => x.Item2).Aggregate((x, y) => x + ", " + y));

            targetList.Add(string.Format(CultureInfo.CurrentCulture, ResourceStrings.DifferenceLogger_AddRowValuesDescription_, keyDescription, leftSummary, rightSummary));
        }

        /// <summary>
        /// Iterates through the manifest column mappings looking for failures based on the specified type handlers and returns descriptions of each mismatch.
        /// </summary>
        private static IList<Tuple<string, string>> GetMismatchedValues(GridRowPair rowPair, ComparisonManifest manifest, 
                                                                        IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            var values = new List<Tuple<string, string>>();

            foreach (var mapping in manifest.ComparisonColumnMappings)
            {
                var lhs = rowPair.LeftRow[mapping.LeftColumnIndex];
                var rhs = rowPair.RightRow[mapping.RightColumnIndex];

                // Each mapping builds its own comparer from both handler lists, so a column counts
                // as mismatched only by that column's type rules; any result other than NotEqual
                // is skipped.
                if (mapping.CreateComparer(leftTypeHandlers, rightTypeHandlers).Compare(lhs, rhs) != ValueComparisonResult.NotEqual)
                {
                    continue;
                }

                var leftColumnName = leftTypeHandlers[mapping.LeftColumnIndex].ColumnName;
                var rightColumnName = rightTypeHandlers[mapping.RightColumnIndex].ColumnName;

                // Example: column "Amount" holding null formats as "[Amount: <null>]".
                var leftDescription = string.Format(CultureInfo.CurrentCulture, KeyValueFormat, leftColumnName, lhs ?? NullValue);
                var rightDescription = string.Format(CultureInfo.CurrentCulture, KeyValueFormat, rightColumnName, rhs ?? NullValue);

                values.Add(new Tuple<string, string>(leftDescription, rightDescription));
            }

            return values;
        }

        /// <summary>
        /// Gets the key description from the specified collection. If fewer descriptions were kept than there
        /// were rows, the description names how many of the first rows it covers; otherwise it covers each row.
        /// </summary>
        private static string GetKeyDescription(ICollection<string> keys, long rowCount)
        {
            if (keys.Count == 0)
            {
                return ResourceStrings.DifferenceLogger_GetKeyDescription_There_were_no_key_values_in_the_set_;
            }

            var summary = keys.Select(x => "(" + x + ")").Aggregate((x, y) => x + ", " + y);
            // Fewer kept descriptions than counted rows means the limit truncated the list.
            // Example: 10 kept of 25 rows reads as the key values from the first 10 rows.
            return keys.Count < rowCount
                ? string.Format(CultureInfo.CurrentCulture, ResourceStrings.DifferenceLogger_GetKeyDescription_The_key_values_from_the_first__0__rows_were___1_, keys.Count, summary)
                : string.Format(CultureInfo.CurrentCulture, ResourceStrings.DifferenceLogger_GetKeyDescription_The_key_values_from_each_row_were___0_,summary);
        }

        /// <summary>
        /// Gets the description of the left-only rows recorded in the log.
        /// </summary>
        public string LeftOnlyRowsDescription
        {
            get { return GetKeyDescription(_leftOnlyRowDescriptions, LeftOnlyRows); }
        }

        /// <summary>
        /// Gets the description of the right-only rows recorded in the log.
        /// </summary>
        public string RightOnlyRowsDescription
        {
            get { return GetKeyDescription(_rightOnlyRowDescriptions, RightOnlyRows); }
        }

        /// <summary>
        /// Gets the description of the different rows recorded in the log.
        /// </summary>
        public string DifferentRowsDescription
        {
            get { return GetKeyDescription(_differentRowKeyDescriptions, DifferentRows); }
        }

        /// <summary>
        /// Entries are joined with no separator, so any spacing must come from the resource format
        /// used in AddRowValuesDescription.
        /// </summary>
        public string DifferentRowsValueDescription
        {
            get
            {
                return _differentRowValueDescriptions.Count == 0 ? ResourceStrings.DifferenceLogger_DifferentRowsValueDescription_There_were_no_different_values_in_the_set_ : _differentRowValueDescriptions.Aggregate((x, y) => x + y);
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of row descriptions that will be remembered during this logging session.
        /// </summary>
        public int DifferenceRowDescriptionLimit
        {
            get { return _differenceRowDescriptionLimit; }
            private set
            {
                // Values outside 0..DifferenceRowDescriptionLimitMax are clamped rather than
                // rejected. For example, -5 becomes 0 and 80 becomes 50.
                if (value < DifferenceRowDescriptionLimitMin)
                {
                    _differenceRowDescriptionLimit = DifferenceRowDescriptionLimitMin;
                }
                else if (value > DifferenceRowDescriptionLimitMax)
                {
                    _differenceRowDescriptionLimit = DifferenceRowDescriptionLimitMax;
                }
                else
                {
                    _differenceRowDescriptionLimit = value;
                }
            }
        }

        /// <summary>
        /// Writes an aggregation pair result into the log.
        /// </summary>
        public void WriteAggregationResult(AggregationPairResult result)
        {
            if (result == null)
            {
                throw new ArgumentNullException("result");
            }

            // Unlike WriteRowPair, there is no check that writing has started.
            _writer.Write(AggregationPairHeader);
            result.Serialize(_writer);
            if (result.Result == ValueComparisonResult.NotEqual)
            {
                AggregatesOutOfTolerance++;
            }
        }

        /// <summary>
        /// Starts writing to the log.
        /// </summary>
        public void StartWriting(Stream stream)
        {
            _writer = new BinaryWriter(stream, Encoding.UTF8);
            // The leading integer 2 is the first value written, ahead of the manifest and type
            // handlers. A reader of the log must consume these items in this exact order.
            _writer.Write(2);
            Manifest.Serialize(_writer);
            _writer.WriteList(LeftTypeHandlers, TypeHandlerFactory.Write);
            _writer.WriteList(RightTypeHandlers, TypeHandlerFactory.Write);
            // The ignore flags are written from their values at start; changes made after
            // StartWriting do not reach the log header.
            _writer.Write(IgnorePreferencesHeader);
            _writer.Write(IgnoreLeftOnlyRows);
            _writer.Write(IgnoreRightOnlyRows);
            _writer.Write(IgnoreDifferentRows);
            _writer.Write(IgnoreAggregates);
        }

        /// <summary>
        /// Starts writing to a temp file.
        /// </summary>
        public void StartWriting()
        {
            // GetTempFileName creates an empty file, which FileMode.Create then truncates and
            // reuses. The stream is owned by this object and is closed in StopWriting.
            DataFileName = Path.GetTempFileName();
            _fileStream = new FileStream(DataFileName, FileMode.Create, FileAccess.Write, FileShare.None);
            StartWriting(_fileStream);
        }

        /// <summary>
        /// Gets the name of the temp file that has been created from this writer.
        /// </summary>
        public string DataFileName
        {
            get
            {
                return _dataFileName;
            }
            private set
            {
                _dataFileName = value;       
            }
        }
        
        /// <summary>
        /// Generates the footer and closes the log for writing.
        /// </summary>
        public void StopWriting()
        {
            if (_writer != null)
            {
                // The counts footer is written only while the writer is open, so calling
                // StopWriting again does not append a second footer. The counts are totals,
                // unaffected by the description limit.
                _writer.Write(CountsHeader);
                _writer.Write(DifferentRows);
                _writer.Write(LeftOnlyRows);
                _writer.Write(RightOnlyRows);
                // Disposing the BinaryWriter also closes the underlying stream, including a
                // caller's stream passed to StartWriting(Stream).
                _writer.Dispose();
                _writer = null;
            }
            
            if (_fileStream != null)
            {
                _fileStream.Dispose();
                _fileStream = null;
            }
        }
        
        /// <summary>
        /// Stops writing, and then reads the written log file into memory with the specified row limit.
        /// </summary>
        public DifferenceLog StopWritingAndGetLog(int rowLimit)
        {
            StopWriting();
            // The file must be closed first so the footer is flushed before it is read. This
            // relies on DataFileName, which is set only by the temp-file overload of StartWriting.
            return DifferenceLog.ReadFrom(DataFileName, rowLimit);
        }

        /// <summary>
        /// Finalizer for this object.
        /// </summary>
        ~DifferenceLogger()
        {
            // During finalization only the flag is set; managed objects are not touched and the
            // temp file is left in place.
            Dispose(false);
        }

        /// <summary>
        /// Disposes of any resources used by this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes of any resources used by this object.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    // Finishing the log before deletion releases the file handle so File.Delete
                    // can succeed.
                    if (_fileStream != null || _writer != null)
                    {
                        StopWriting();
                    }

                    if (!string.IsNullOrEmpty(DataFileName))
                    {
                        try
                        {
                            // An IOException, such as the file still being in use, is ignored so
                            // that disposal does not throw. The data file is removed on Dispose,
                            // so a log must be read before that.
                            File.Delete(DataFileName);
                        }
                        catch (IOException)
                        {
                        }
                    }
                }
                
                _disposed = true;
            }
        }
    }
}
