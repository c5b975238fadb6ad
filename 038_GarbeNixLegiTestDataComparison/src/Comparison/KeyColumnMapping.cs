/*
 * Pairs a key column of a left grid with a key column of a right grid, each held as a GridSortKey
 * with an index, a direction flag and a name, and turns that pairing into a row key comparer. Both
 * keys are fixed at construction; the static Change methods build a new mapping with one side
 * replaced and the other side's key object reused. Only IsInvalid can change on an instance, and
 * it raises PropertyChanged when it does. Serialize writes a version number and then both keys,
 * and Deserialize reads them back in that order. CreateComparer resolves each side's column
 * against its type handlers and picks a shared comparison type, then wraps one per-row comparison
 * in a delegate.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using AggregatorImplementations;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    public class KeyColumnMapping : INotifyPropertyChanged, IPairedColumnEntry
    {
        private readonly GridSortKey _leftKey;
        private readonly GridSortKey _rightKey;
        private bool _isInvalid;
        /// <summary>
        /// Serialize writes this first; Deserialize accepts any positive version and reads the same
        /// two-key layout for each, so a new layout needs its own version branch there.
        /// </summary>
        private const int SerializationVersion = 2;

        /// <summary>
        /// Defines a blank key. The left and right column names and indexes must be set after instantiation.
        /// </summary>
        /// <param name="columnName">The column name.</param>
        /// <param name="columnIndex">The column index.</param>
        public KeyColumnMapping(string columnName, int columnIndex)
        {
            // Both sides start with the same index and name and an ascending direction (false is
            // the IsDescending flag); callers set the real sides later.
            _leftKey = new GridSortKey(columnIndex, false, columnName);
            _rightKey = new GridSortKey(columnIndex, false, columnName);
        }

        /// <summary>
        /// Defines a (potentially) full pairing of keys. This works great for either an index-name-based or index-based pair.
        /// </summary>
        /// <param name="leftKey">The left key.</param>
        /// <param name="rightKey">The right key.</param>
        public KeyColumnMapping(GridSortKey leftKey, GridSortKey rightKey)
        {
            if (leftKey == null)
            {
                throw new ArgumentNullException("leftKey");
            }

            if (rightKey == null)
            {
                throw new ArgumentNullException("rightKey");
            }

            _leftKey = leftKey;
            _rightKey = rightKey;
        }

        public static KeyColumnMapping ChangeLeftIndex(KeyColumnMapping existing, int newIndex, string newColumnName)
        {
            if (existing == null)
            {
                throw new ArgumentNullException("existing");
            }

            // The new left key keeps the old left direction, while the right key object is shared
            // with the existing mapping, which itself is left unchanged.
            return new KeyColumnMapping(new GridSortKey(newIndex, existing.LeftKey.IsDescending, newColumnName), existing.RightKey);
        }

        public static KeyColumnMapping ChangeRightIndex(KeyColumnMapping existing, int newIndex, string newColumnName)
        {
            if (existing == null)
            {
                throw new ArgumentNullException("existing");
            }

            // Mirror of ChangeLeftIndex: the right direction is kept and the left key object is
            // reused.
            return new KeyColumnMapping(existing.LeftKey, new GridSortKey(newIndex, existing.RightKey.IsDescending, newColumnName));
        }

        public GridSortKey LeftKey
        {
            get
            {
                return _leftKey;
            }
        }

        public GridSortKey RightKey
        {
            get
            {
                return _rightKey;
            }
        }

        public bool IsInvalid
        {
            get
            {
                return _isInvalid;
            }
            set
            {
                // An unchanged value returns early, so PropertyChanged fires only on a real
                // change.
                if (_isInvalid == value)
                {
                    return;
                }

                _isInvalid = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsInvalid"));
            }
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Layout is an Int32 version, then the left key, then the right key; Deserialize
            // depends on this order.
            writer.Write(SerializationVersion);

            LeftKey.Serialize(writer);
            RightKey.Serialize(writer);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "KeyColumnMapping", Justification = "Is correct.")]
        public static KeyColumnMapping Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            int version = reader.ReadInt32();

            // A version of zero or below skips both key reads and ends in InvalidDataException.
            if (version > 0)
            {
                GridSortKey leftKey = GridSortKey.Deserialize(reader);
                GridSortKey rightKey = GridSortKey.Deserialize(reader);

                return new KeyColumnMapping(leftKey, rightKey);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize KeyColumnMapping instance with serialization version of {0}", version));
        }

        public IKeyComparer CreateComparer(IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            if (leftTypeHandlers == null)
            {
                throw new ArgumentNullException("leftTypeHandlers");
            }

            if (rightTypeHandlers == null)
            {
                throw new ArgumentNullException("rightTypeHandlers");
            }

            // The indexes captured by the comparer are the ones RefineColumnChoice returns from
            // each key and its handler list, not the stored LeftColumnIndex and RightColumnIndex.
            int leftColumnIndex = ColumnMappingRefiner.RefineColumnChoice(LeftKey, leftTypeHandlers);
            int rightColumnIndex = ColumnMappingRefiner.RefineColumnChoice(RightKey, rightTypeHandlers);

            // Only the upper bound is checked here: with three left handlers, a refined index of 3
            // throws.
            if (leftTypeHandlers.Count <= leftColumnIndex)
            {
                throw new ArgumentOutOfRangeException("leftTypeHandlers", ResourceStrings.KeyColumnMapping_CreateComparer_The_selected_left_key_column_index_is_out_of_range_for_the_specified_grid_);
            }

            if (rightTypeHandlers.Count <= rightColumnIndex)
            {
                throw new ArgumentOutOfRangeException("rightTypeHandlers", ResourceStrings.KeyColumnMapping_CreateComparer_The_selected_right_key_column_index_is_out_of_range_for_the_specified_grid_);
            }

            ITypeHandler leftTypeHandler = leftTypeHandlers[leftColumnIndex];
            ITypeHandler rightTypeHandler = rightTypeHandlers[rightColumnIndex];

            Type leftColumnType = leftTypeHandler.ColumnType;
            Type rightColumnType = rightTypeHandler.ColumnType;

            Type comparisonType = TypeCompatibilityMap.GetComparisonType(leftColumnType, rightColumnType);

            // A null result means the two column types have no common comparison type, so no
            // comparer can be built and both type names are reported.
            if (comparisonType == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Could not find a key comparer for the types '{0}' and '{1}'.", leftColumnType.FullName, rightColumnType.FullName));
            }

            ITypeComparer ColumnComparer = TypeHandlerFactory.Create(comparisonType);

            // The lambda captures the comparer and both refined indexes, so each call reads the
            // left row at the left index and the right row at the right index; the comparer stays
            // bound to the handlers it was created from.
            return new DelegateKeyComparer((IGridRow leftRow, IGridRow rightRow) => ColumnComparer.CompareKeys(leftRow[leftColumnIndex], rightRow[rightColumnIndex]));
        }

        /// <summary>
        /// These four properties report the stored keys' values as they are, without the refinement
        /// CreateComparer applies.
        /// </summary>
        public int LeftColumnIndex
        {
            get
            {
                return LeftKey.ColumnIndex;
            }
        }

        public int RightColumnIndex
        {
            get
            {
                return RightKey.ColumnIndex;
            }
        }

        public string LeftColumnName
        {
            get
            {
                return LeftKey.ColumnName;
            }
        }

        public string RightColumnName
        {
            get
            {
                return RightKey.ColumnName;
            }
        }

        /// <summary>
        /// Raised only by the IsInvalid setter, with "IsInvalid" as the property name.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
