/*
 * Holds one tabular result set: its rows plus one type handler per column. The rows live in a
 * store kept in memory or on disk, chosen by a constructor flag. FromDataReader builds a handler
 * for each field and reads rows through per-column reader functions that are fixed by the first
 * row. It then retypes any column that came back as object. Sort and IsSorted turn sort keys into
 * per-column comparers and remember the last confirmed key list in _sortOrder, so a repeat request
 * with equal keys returns at once. Serialize and Deserialize write and read the same field order,
 * and Dispose releases the row store.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using BatchRunner;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// Rows, handlers and sort keys all use the same column positions, because every row is read,
    /// compared and written through _typeHandlers by index.
    /// </summary>
    [Serializable]
    [Localizable(false)]
    public class Grid : IGrid
    {
        /// <summary>
        /// Written first by Serialize. Deserialize rejects only zero or negative values.
        /// </summary>
        private const int SerializationVersion = 1;
        /// <summary>
        /// The last key list that Sort applied or IsSorted confirmed. It is empty until then, is
        /// reset by FromDataReader, and is used only to skip work when the same keys are requested
        /// again.
        /// </summary>
        private readonly List<GridSortKey> _sortOrder = new List<GridSortKey>();
        private readonly List<ITypeHandler> _typeHandlers = new List<ITypeHandler>();
        /// <summary>
        /// The row store is chosen once in the constructor and disposed with the grid. It is given
        /// the handler list before any rows are added.
        /// </summary>
        private readonly IGridRowStore _gridRows;

        private bool _disposed;

        /// <summary>
        /// Passes 16 as the row count argument because the real number of rows is not known until
        /// the reader has been read to the end.
        /// </summary>
        public Grid(IDataReader reader, bool diskBased)
            : this(16, diskBased)
        {
            FromDataReader(reader);
        }

        /// <summary>
        /// The rowCount argument reaches only the memory store; the disk store is built without it.
        /// </summary>
        private Grid(int rowCount, bool diskBased)
        {
            if (diskBased)
            {
                _gridRows = new DiskGridRowStore();
            }
            else
            {
                _gridRows = new MemoryGridRowStore(rowCount);
            }
        }

        /// <summary>
        /// The finalizer passes false, which only marks the grid disposed. The row store is
        /// released only through an explicit Dispose call.
        /// </summary>
        ~Grid()
        {
            Dispose(false);
        }

        /// <summary>
        /// True only if every column's handler can serialize. A grid with no columns yields true,
        /// because All over an empty sequence is true.
        /// </summary>
        public bool CanSerialize
        {
            get
            {
                return (from x in _typeHandlers
                        select x.CanSerialize).All(x => x);
            }
        }

        public int ColumnCount
        {
            get { return _typeHandlers.Count; }
        }

        public int RowCount
        {
            get { return _gridRows.Count; }
        }

        /// <summary>
        /// Returns a new list on each call, so adding or removing entries does not change the
        /// grid's columns.
        /// </summary>
        public IList<ITypeHandler> TypeHandlers
        {
            get { return new List<ITypeHandler>(_typeHandlers); }
        }

        /// <summary>
        /// Reads the layout that Serialize writes, in this order: version, column count, row count,
        /// one handler per column, each row, then the sort-key list.
        /// </summary>
        public static Grid Deserialize(BinaryReader reader, bool diskBased)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version > 0)
            {
                var typeCount = reader.ReadInt32();
                var rowCount = reader.ReadInt32();
                Grid grid = null;
                try
                {
                    grid = new Grid(rowCount, diskBased);
                    for (var i = 0; i < typeCount; i++)
                    {
                        grid._typeHandlers.Add(TypeHandlerFactory.Read(reader));
                    }
                    // The store must know the handlers before rows are added, the same order
                    // FromDataReader uses.
                    grid._gridRows.SetTypeHandlers(grid._typeHandlers);
                    for (var i = 0; i < rowCount; i++)
                    {
                        // Each row is decoded with the handler list just read, so handler order
                        // must match the order used when writing.
                        grid._gridRows.Add(GridRow.Deserialize(reader, grid._typeHandlers));
                    }
                    grid._sortOrder.Clear();
                    grid._sortOrder.AddRange(reader.ReadList(GridSortKey.Deserialize));
                    return grid;
                }
                catch
                {
                    // A partly filled grid is disposed so that its row store is released before
                    // the exception propagates.
                    if (grid != null)
                    {
                        grid.Dispose();
                    }
                    throw;
                }
            }
            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize Grid instance with serialization version of {0}", version));
        }

        public string ColumnName(int index)
        {
            // An out-of-range index gives an empty string here, and null in ColumnType, instead of
            // throwing.
            return ValidIndex(index) ? _typeHandlers[index].ColumnName : string.Empty;
        }

        public Type ColumnType(int index)
        {
            return ValidIndex(index) ? _typeHandlers[index].ColumnType : null;
        }

        /// <summary>
        /// Builds an in-memory grid with this grid's handlers and recorded sort order plus the
        /// given rows. The rows are added as they are, without sorting, and the list's count is
        /// passed as the memory store's row count.
        /// </summary>
        public IGrid CreateCompatibleGrid(IList<IGridRow> validationFailureRows)
        {
            if (validationFailureRows == null)
            {
                throw new ArgumentNullException("validationFailureRows");
            }

            Grid grid = null;
            try
            {
                grid = new Grid(validationFailureRows.Count, false);
                _typeHandlers.Each(grid._typeHandlers.Add);
                _sortOrder.Each(grid._sortOrder.Add);
                validationFailureRows.Each(grid._gridRows.Add);
                return grid;
            }
            catch
            {
                if (grid != null)
                {
                    grid.Dispose();
                }
                throw;
            }
        }

        public string DataTypeName(int index)
        {
            return ValidIndex(index) ? _typeHandlers[index].DataTypeName : string.Empty;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void FromDataReader(IDataReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Clearing rows, sort order and handlers first means a reused grid keeps nothing from
            // its previous result set.
            _gridRows.Clear();
            _sortOrder.Clear();
            _typeHandlers.Clear();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                _typeHandlers.Add(TypeHandlerFactory.Create(reader, i));
            }

            _gridRows.SetTypeHandlers(_typeHandlers);
            if (reader.Read())
            {
                GridRow firstRow;
                // The first row decides, per column, whether values are read with GetValue or as
                // raw bytes. Later rows reuse those functions instead of deciding again.
                var columnFunctions = ReadFirstGridRow(reader, out firstRow);
                _gridRows.Add(firstRow);

                while (reader.Read())
                {
                    _gridRows.Add(new GridRow(reader, columnFunctions));
                }
            }

            // Columns whose handler reports object are retyped from the values actually stored.
            // For example, a column holding only strings and nulls gets a handler for String. An
            // empty result or an all-null column keeps its object handler, because DetermineType
            // returns null.
            for (var i = 0; i < _typeHandlers.Count; i++)
            {
                var handler = _typeHandlers[i];
                if (handler.ColumnType != typeof(object))
                {
                    continue;
                }

                var newType = DetermineType(i);
                if (newType != null && newType != typeof(object))
                {
                    _typeHandlers[i] = TypeHandlerFactory.Create(newType, i, handler.ColumnName, newType.Name);
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public IEnumerator<IGridRow> GetEnumerator()
        {
            return _gridRows.GetEnumerator();
        }

        /// <summary>
        /// Same as the two-argument overload, with duplicate keys allowed.
        /// </summary>
        public bool IsSorted(IEnumerable<GridSortKey> gridSortKeys)
        {
            return IsSorted(gridSortKeys, false);
        }

        /// <summary>
        /// Determines whether [is sorted] [the specified grid sort keys].
        /// </summary>
        /// <param name="gridSortKeys">The grid sort keys.</param>
        /// <param name="forUniqueKeys">When true then if a completely equal key is found
        /// then this method will return false knowing that there were not
        /// unique.</param>
        /// <returns>
        /// Determines whether [is sorted] [the specified grid sort keys].
        /// </returns>
        public bool IsSorted(IEnumerable<GridSortKey> gridSortKeys, bool forUniqueKeys)
        {
            // Zero or one row counts as ordered, and this returns before the keys are enumerated
            // or validated.
            if (_gridRows.Count < 2)
            {
                return true;
            }

            var sortKeys = gridSortKeys.ToList();
            // Keys equal to the recorded order are accepted without scanning. An empty key list
            // also returns true here while no order is recorded, before the at-least-one-key
            // check.
            if (sortKeys.SequenceEqual(_sortOrder))
            {
                return true;
            }

            var comparers = BuildComparers(sortKeys);
            if (comparers.Count == 0)
            {
                throw new InvalidOperationException("At least one grid sort key is required.");
            }

            using (var e = _gridRows.GetEnumerator())
            {
                if (!e.MoveNext())
                {
                    return true;
                }

                var previousRow = e.Current;
                while (e.MoveNext())
                {
                    var currentRow = e.Current;
                    var compareResult = 0;
                    // Keys are checked in order, like a lexicographic compare. The first key
                    // showing previous before current settles the pair, a key showing previous
                    // after current proves the grid unsorted, and equal keys fall through to the
                    // next. For example, with keys (A ascending, B descending), rows (1,5) then
                    // (1,7) compare equal on A; on B the negated compare of 5 against 7 is
                    // positive, so the result is false.
                    foreach (var comparer in comparers)
                    {
                        compareResult = comparer(previousRow, currentRow);
                        if (compareResult < 0)
                        {
                            break;
                        }
                        if (compareResult > 0)
                        {
                            return false;
                        }
                    }

                    // compareResult stays 0 only when every key compared equal, because a negative
                    // result breaks out of the loop. With forUniqueKeys set, such a duplicate
                    // fails the check.
                    if (forUniqueKeys && compareResult == 0)
                    {
                        return false;
                    }

                    previousRow = currentRow;
                }
            }

            // A successful scan is recorded as the current order, so later Sort or IsSorted calls
            // with the same keys skip the work.
            _sortOrder.Clear();
            _sortOrder.AddRange(sortKeys);

            return true;
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // This layout is read back by Deserialize. The row count is written before the rows so
            // the reader knows how many to decode.
            writer.Write(SerializationVersion);
            writer.Write(_typeHandlers.Count);
            writer.Write(_gridRows.Count);
            foreach (var handler in _typeHandlers)
            {
                TypeHandlerFactory.Write(handler, writer);
            }

            foreach (var row in _gridRows)
            {
                row.Serialize(writer, _typeHandlers);
            }
            writer.WriteList(_sortOrder, (x, b) => x.Serialize(b));
        }

        /// <summary>
        /// Sorts the grid according to the key information provided.
        /// </summary>
        /// <param name="gridSortKeys"> </param>
        /// <exception cref="InvalidOperationException">
        /// Is thrown if the provided sort keys are not
        /// valid for the column's available.
        /// </exception>
        public void Sort(IEnumerable<GridSortKey> gridSortKeys)
        {
            // Same shortcuts as IsSorted: with fewer than two rows, or keys equal to the recorded
            // order, the rows stay untouched and _sortOrder is not updated.
            if (_gridRows.Count < 2)
            {
                return;
            }

            var sortKeys = gridSortKeys.ToList();
            if (sortKeys.SequenceEqual(_sortOrder))
            {
                return;
            }

            // BuildComparers throws for an out-of-range column or for a type that cannot compare
            // keys. It does so before sorting starts, so the rows and the recorded order stay
            // unchanged.
            _gridRows.Sort(new GridRowKeyComparer(BuildComparers(sortKeys)));

            _sortOrder.Clear();
            _sortOrder.AddRange(sortKeys);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    _gridRows.Dispose();
                }

                _disposed = true;
            }
        }

        /// <summary>
        /// Calling GetBytes with a null buffer returns the field's length, which sizes the array
        /// for the second call. That length is cast to int for the copy.
        /// </summary>
        private static byte[] ReadBinaryColumn(IDataRecord sdr, int i)
        {
            var size = sdr.GetBytes(i, 0, null, 0, 0);
            var bytes = new byte[size];
            sdr.GetBytes(i, 0, bytes, 0, (int) size);

            return bytes;
        }

        private List<Func<IDataRecord, object>> ReadFirstGridRow(IDataRecord sdr, out GridRow gridRow)
        {
            var columnFunctions = new List<Func<IDataRecord, object>>();
            gridRow = new GridRow(ColumnCount);

            for (var i = 0; i < ColumnCount; i++)
            {
                // Copies the loop index so that each stored lambda reads its own column, not the
                // loop variable's final value.
                var columnIndex = i;
                try
                {
                    gridRow[i] = sdr.GetValue(columnIndex);
                    columnFunctions.Add(r => r.GetValue(columnIndex));
                }
                catch (FileNotFoundException)
                {
                    gridRow[i] = ReadBinaryColumn(sdr, columnIndex);
                    columnFunctions.Add(r => ReadBinaryColumn(r, columnIndex));
                }
            }

            return columnFunctions;
        }

        /// <summary>
        /// Turns each sort key into a row comparison, in key order. A descending key negates its
        /// handler's result.
        /// </summary>
        private List<Func<IGridRow, IGridRow, int>> BuildComparers(IEnumerable<GridSortKey> sortKeys)
        {
            var comparers = new List<Func<IGridRow, IGridRow, int>>();
            foreach (var sortKey in sortKeys)
            {
                // A column index past the last handler throws before any comparer is built.
                if (sortKey.ColumnIndex >= _typeHandlers.Count)
                {
                    throw new InvalidOperationException("Invalid sorting key column index specified.");
                }

                var typeHandler = _typeHandlers[sortKey.ColumnIndex];
                if (!typeHandler.CanCompareKeys)
                {
                    throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot use the type {0} as a sort key.", typeHandler.ColumnType.Name));
                }

                if (sortKey.IsDescending)
                {
                    comparers.Add((previous, current) => typeHandler.CompareKeys(previous, current) * -1);
                }
                else
                {
                    comparers.Add(typeHandler.CompareKeys);
                }
            }

            return comparers;
        }

        /// <summary>
        /// Infers one type for a column from the runtime types of its non-null values. Returns null
        /// when there are no rows, no non-null values, or no common type.
        /// </summary>
        private Type DetermineType(int index)
        {
            if (_gridRows.Count == 0)
            {
                return null;
            }

            var types = new HashSet<Type>((from x in _gridRows
                                           select x[index]
                                           into value
                                               where value != null
                                               select value.GetType()));

            switch (types.Count)
            {
                case 0:
                    return null;
                case 1:
                    return types.First();
            }

            // With several types, folds them pairwise through TypeCompatibilityMap: each step's
            // result is combined with the next type, and any null result stops with null. The
            // HashSet's enumeration order decides the pairing order.
            var typeList = types.ToList();
            var type = typeList[0];
            for (var j = 1; j < typeList.Count; j++)
            {
                type = TypeCompatibilityMap.GetComparisonType(type, typeList[j]);
                if (type == null)
                {
                    return null;
                }
            }

            return type;
        }

        private bool ValidIndex(int index)
        {
            return index >= 0 && index < ColumnCount;
        }
    }
}
