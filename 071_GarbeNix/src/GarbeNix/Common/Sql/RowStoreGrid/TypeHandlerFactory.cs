/*
 * Builds and serializes the per-column type handlers and comparers for the row-store grid, working
 * from a column's runtime type. The static constructor hooks an assembly resolver and then fills
 * three dictionaries keyed by the same set of types: value writers, value readers and key
 * comparers. Each Create overload looks the column type up in all three and passes whatever
 * delegates it finds into a TypeHandler or TypeComparer. Write stores a handler's column metadata,
 * not the delegates, and Read rebuilds an equivalent handler from that metadata by going back
 * through Create.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Types;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// Represents the type handler factory.
    /// </summary>
    [Serializable]
    public static class TypeHandlerFactory
    {
        #region Constants and Fields

        /// <summary>
        /// The serialization version.
        /// </summary>
        private const int SerializationVersion = 1;

        /// <summary>
        /// The names spatial types assembly.
        /// </summary>
        // ReSharper disable once StringLiteralTypo
        private const string NamesSpatialTypesAssembly = "Microsoft.SqlServer.Types, Version=10.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91";

        /// <summary>
        /// The other spatial types assemblies.
        /// </summary>
        // ReSharper disable once StringLiteralTypo
        private static readonly IList<string> OtherSpatialTypesAssemblies = new[]
        {
            // ReSharper disable once StringLiteralTypo
            "Microsoft.SqlServer.Types, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",

            // ReSharper disable once StringLiteralTypo
            "Microsoft.SqlServer.Types, Version=12.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",

            // ReSharper disable once StringLiteralTypo
            "Microsoft.SqlServer.Types, Version=13.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",

            // ReSharper disable once StringLiteralTypo
            "Microsoft.SqlServer.Types, Version=14.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
        };

        /// <summary>
        /// The key comparer.
        /// </summary>
        private static Dictionary<Type, Func<object, object, int>> _keyComparers;

        /// <summary>
        /// The reader.
        /// </summary>
        private static Dictionary<Type, Func<BinaryReader, object>> _readers;

        /// <summary>
        /// The writer.
        /// </summary>
        private static Dictionary<Type, Action<object, BinaryWriter>> _writers;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Initializes static members of the <see cref="TypeHandlerFactory"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Required to be handled via method to provide a chance for the resolver to be installed")]
        static TypeHandlerFactory()
        {
            // Requests for the version 10.0 spatial types assembly are redirected to versions 11
            // through 14. The handler is registered process-wide on the current AppDomain and
            // stays attached for the life of the domain.
            AppDomain.CurrentDomain.AssemblyResolve += (_, e) =>
            {
                // Only an exact, case-insensitive match on the full display name is redirected, so
                // a request for version 10.0 written with different formatting, or for any other
                // assembly, falls through to the null return.
                if (e.Name.Equals(NamesSpatialTypesAssembly, StringComparison.OrdinalIgnoreCase))
                {
                    // Candidates are tried in list order, oldest first, so the lowest installed
                    // version from 11.0 upward is the one returned.
                    foreach (var otherSpatialTypesAssembly in OtherSpatialTypesAssemblies)
                    {
                        Assembly loadedAssembly;
                        // Missing, unloadable or wrong-format assemblies only move the loop on to
                        // the next candidate; any other exception from Assembly.Load escapes the
                        // resolver.
                        try
                        {
                            loadedAssembly = Assembly.Load(otherSpatialTypesAssembly);
                        }
                        catch (FileNotFoundException)
                        {
                            loadedAssembly = null;
                        }
                        catch (FileLoadException)
                        {
                            loadedAssembly = null;
                        }
                        catch (BadImageFormatException)
                        {
                            loadedAssembly = null;
                        }

                        if (loadedAssembly != null)
                        {
                            return loadedAssembly;
                        }
                    }
                }

                // Returning null lets the runtime report its usual load failure when nothing
                // matched or no candidate could be loaded.
                return null;
            };

            // Must run after the resolver is attached, because the dictionaries name SqlGeography,
            // SqlGeometry and SqlHierarchyId, and loading those types may need the redirect.
            InitializeCore();
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Creates an <see cref="ITypeComparer"/> instance.
        /// </summary>
        /// <param name="columnType">Type of the column.</param>
        /// <returns>An <see cref="ITypeComparer"/> instance.</returns>
        public static ITypeComparer Create(Type columnType)
        {
            // The delegates stay null unless a lookup finds them, so an unregistered type, or a
            // null columnType, yields a comparer with no writer, reader or key comparer.
            Func<object, object, int> keyComparer = null;
            Action<object, BinaryWriter> writer = null;
            Func<BinaryReader, object> reader = null;

            if (columnType != null)
            {
                _writers.TryGetValue(columnType, out writer);
                bool success = _readers.TryGetValue(columnType, out reader);
                // SqlGeography and SqlGeometry are registered with a null comparer, so for them
                // the lookup succeeds but still leaves keyComparer null.
                _keyComparers.TryGetValue(columnType, out keyComparer);
            }

            return new TypeComparer(columnType, keyComparer, writer, reader);
        }

        /// <summary>
        /// Creates an <see cref="ITypeHandler"/> instance.
        /// </summary>
        /// <param name="columnType">Type of the column.</param>
        /// <param name="columnIndex">The column index.</param>
        /// <param name="columnName">Name of the column.</param>
        /// <param name="dataTypeName">Name of the data type.</param>
        /// <returns>An <see cref="ITypeHandler"/> instance.</returns>
        public static ITypeHandler Create(Type columnType, int columnIndex, string columnName, string dataTypeName)
        {
            // Same lookup as the comparer overload; a null or unregistered type yields a handler
            // whose writer, reader and key comparer are null, while the column metadata is still
            // passed on.
            Func<object, object, int> keyComparer = null;
            Action<object, BinaryWriter> writer = null;
            Func<BinaryReader, object> reader = null;

            if (columnType != null)
            {
                _writers.TryGetValue(columnType, out writer);
                _readers.TryGetValue(columnType, out reader);
                _keyComparers.TryGetValue(columnType, out keyComparer);
            }

            return new TypeHandler(columnType, columnIndex, columnName, dataTypeName, writer, reader, keyComparer);
        }

        /// <summary>
        /// Creates an <see cref="ITypeHandler"/> instance.
        /// </summary>
        /// <param name="dataReader">The data reader.</param>
        /// <param name="columnIndex">The column index.</param>
        /// <returns>An <see cref="ITypeHandler"/> instance.</returns>
        public static ITypeHandler Create(IDataRecord dataReader, int columnIndex)
        {
            if (dataReader == null)
            {
                throw new ArgumentNullException("dataReader");
            }

            // Valid indexes run from 0 to FieldCount - 1; with three fields, 0, 1 and 2 pass and 3
            // throws.
            if (columnIndex < 0 || columnIndex >= dataReader.FieldCount)
            {
                throw new ArgumentOutOfRangeException("columnIndex");
            }

            // The metadata comes from the record's schema, so the handler is typed by the
            // provider's field type rather than by any value in the row.
            var columnName = dataReader.GetName(columnIndex);
            var columnType = dataReader.GetFieldType(columnIndex);
            var dataTypeName = dataReader.GetDataTypeName(columnIndex);

            return Create(columnType, columnIndex, columnName, dataTypeName);
        }

        /// <summary>
        /// Reads an <see cref="ITypeHandler"/> instance from the specified <see cref="BinaryReader"/>.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>An <see cref="ITypeHandler"/> instance.</returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TypeHandler", Justification = "Is correct.")]
        public static ITypeHandler Read(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Fields are read in exactly the order Write emits them: version, assembly-qualified
            // type name, column index, column name and data type name.
            var serializationVersion = reader.ReadInt32();
            // Only zero and negative versions are rejected; any positive version, including one
            // above SerializationVersion, is read with this same layout.
            if (serializationVersion <= 0)
            {
                throw new InvalidDataException(
                    string.Format(
                        CultureInfo.InvariantCulture,
                        "Could not deserialize TypeHandler instance with serialization version of {0}",
                        serializationVersion));
            }

            var columnTypeName = reader.ReadString();
            var columnIndex = reader.ReadInt32();
            var columnName = reader.ReadString();
            var dataTypeName = reader.ReadString();

            // The stored name is assembly-qualified, so resolving it loads the named assembly, and
            // a name that points at the version 10.0 spatial types assembly can go through the
            // resolver above.
            var columnType = Type.GetType(columnTypeName);
            if (columnType == null)
            {
                throw new InvalidDataException(
                    string.Format(
                        CultureInfo.InvariantCulture,
                        "Could not find the runtime type {0}",
                        columnTypeName));
            }

            // The delegates are not stored in the stream; they are looked up again from the
            // dictionaries by the resolved type.
            return Create(columnType, columnIndex, columnName, dataTypeName);
        }

        /// <summary>
        /// Writes an <see cref="ITypeHandler"/> instance using the specified <see cref="BinaryWriter"/>.
        /// </summary>
        /// <param name="handler">The handler.</param>
        /// <param name="writer">The writer.</param>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "AssemblyQualifiedName", Justification = "Is correct.")]
        public static void Write(ITypeHandler handler, BinaryWriter writer)
        {
            if (handler == null)
            {
                throw new ArgumentNullException("handler");
            }

            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Layout is a 32-bit version followed by the type's assembly-qualified name, the
            // column index, the column name and the data type name, which matches the reading
            // order in Read.
            writer.Write(SerializationVersion);
            // The version has already been written when this check runs, so a throw here leaves
            // those four bytes in the stream.
            if (handler.ColumnType.AssemblyQualifiedName == null)
            {
                throw new InvalidOperationException("Could not get AssemblyQualifiedName for the specified type handler.");
            }

            writer.Write(handler.ColumnType.AssemblyQualifiedName);
            writer.Write(handler.ColumnIndex);
            // BinaryWriter.Write(string) throws on null, so a handler with a null column name or
            // data type name cannot be written.
            writer.Write(handler.ColumnName);
            writer.Write(handler.DataTypeName);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Compares the specified left and right using the specified comparison.
        /// </summary>
        /// <typeparam name="T">The type of the object to be compared.</typeparam>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <param name="comparison">The comparison.</param>
        /// <returns>The comparison result.</returns>
        private static int Compare<T>(object left, object right, Func<T, T, int> comparison)
        {
            // Null and DBNull are treated alike and sort after every real value: (null, 5) returns
            // 1, (5, DBNull) returns -1, and two nulls compare as equal.
            if (left == null || left == DBNull.Value)
            {
                if (right == null || right == DBNull.Value)
                {
                    return 0;
                }

                return 1;
            }
            else if (right == null || right == DBNull.Value)
            {
                return -1;
            }

            T a, b;
            // Values of the expected type are unboxed directly; otherwise both are converted with
            // the invariant culture, so an int column compared with a boxed long 7 turns it into
            // int 7, and a value with no conversion makes Convert.ChangeType throw.
            if (left is T && right is T)
            {
                a = (T)left;
                b = (T)right;
            }
            else
            {
                a = (T)Convert.ChangeType(left, typeof(T), CultureInfo.InvariantCulture);
                b = (T)Convert.ChangeType(right, typeof(T), CultureInfo.InvariantCulture);
            }

            return comparison(a, b);
        }

        /// <summary>
        /// Compares the byte arrays.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The comparison result.</returns>
        private static int CompareByteArrays(ICollection<byte> left, IList<byte> right)
        {
            // Length decides first, so a shorter array always sorts first regardless of content:
            // [9] versus [1, 2] gives 1 - 2 = -1.
            if (left.Count != right.Count)
            {
                return left.Count - right.Count;
            }

            // For equal lengths the result is the difference of the first unequal bytes, e.g. [1,
            // 5] versus [1, 3] gives 2; FirstOrDefault yields 0 when every byte matches.
            var comparer = left
                .Select((t, i) => t - right[i])
                .FirstOrDefault(diff => diff != 0);

            return comparer;
        }

        /// <summary>
        /// Compares the strings.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The comparison result.</returns>
        private static int CompareStrings(string left, string right)
        {
            var leftLength = left.Length;
            var rightLength = right.Length;

            var minLength = Math.Min(left.Length, right.Length);
            // Characters are compared by their UTF-16 code values up to the shorter length, so the
            // order is case-sensitive and culture-independent: 'A' (65) sorts before 'a' (97).
            for (var i = 0; i < minLength; i++)
            {
                var leftChar = left[i];
                var rightChar = right[i];
                if (leftChar != rightChar)
                {
                    // A space sorts before any other character, even control characters with lower
                    // codes: "a b" versus "a\tb" returns -1 although a tab is code 9 and a space
                    // code 32.
                    if (leftChar == ' ')
                    {
                        return -1;
                    }
                    else if (rightChar == ' ')
                    {
                        return 1;
                    }

                    var diff = leftChar.CompareTo(rightChar);
                    if (diff != 0)
                    {
                        return diff;
                    }
                }
            }

            // When one string is a prefix of the other, the shorter sorts first by the length
            // difference: "ab" versus "abc" gives -1.
            return leftLength == rightLength ? 0 : leftLength - rightLength;
        }

        /// <summary>
        /// Initializes the core.
        /// </summary>
        private static void InitializeCore()
        {
            // Kept as a separate method so that the static constructor attaches the resolver
            // before any code touching the spatial types runs.
            InitializeDictionaries();
        }

        /// <summary>
        /// Initializes the dictionaries.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Is not complex.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "Is not complex.")]
        private static void InitializeDictionaries()
        {
            // Each writer unboxes the value to its key type, so values must arrive as that exact
            // type; the SqlGuid and SortTransformGuid entries are the exception and expect a boxed
            // Guid, which they wrap before writing.
            _writers = new Dictionary<Type, Action<object, BinaryWriter>>
            {
                // ReSharper disable PossibleInvalidCastException
                { typeof(bool), (value, writer) => writer.Write((bool)value) },
                { typeof(byte), (value, writer) => writer.Write((byte)value) },
                { typeof(byte[]), (value, writer) => writer.WriteByteArray((byte[])value) },
                { typeof(char), (value, writer) => writer.Write((char)value) },
                { typeof(DateTime), (value, writer) => writer.Write((DateTime)value) },
                { typeof(decimal), (value, writer) => writer.Write((decimal)value) },
                { typeof(double), (value, writer) => writer.Write((double)value) },
                { typeof(float), (value, writer) => writer.Write((float)value) },
                { typeof(Guid), (value, writer) => writer.Write((Guid)value) },
                { typeof(int), (value, writer) => writer.Write((int)value) },
                { typeof(long), (value, writer) => writer.Write((long)value) },
                { typeof(short), (value, writer) => writer.Write((short)value) },
                { typeof(string), (value, writer) => writer.Write(value.ToString()) },
                // Geography Data Type
                { typeof(SqlGeography), (value, writer) => writer.Write((SqlGeography)value) },
                // Geometry Data Type
                { typeof(SqlGeometry), (value, writer) => writer.Write((SqlGeometry)value) },
                // HierarchyId Data Type
                { typeof(SqlHierarchyId), (value, writer) => writer.Write((SqlHierarchyId)value) },
                { typeof(SqlGuid), (value, writer) => writer.Write(new SqlGuid((Guid)value)) },
                { typeof(TimeSpan), (value, writer) => writer.Write((TimeSpan)value) },
                { typeof(SortTransformGuid), (value, writer) => writer.Write(new SortTransformGuid((Guid)value)) },
                // ReSharper restore PossibleInvalidCastException
            };

            // Each reader must consume exactly what the writer for the same key produced, since
            // values are read back in sequence from one stream and a mismatch shifts every later
            // read.
            _readers = new Dictionary<Type, Func<BinaryReader, object>>
            {
                { typeof(bool), reader => reader.ReadBoolean() },
                { typeof(byte), reader => reader.ReadByte() },
                { typeof(byte[]), reader => reader.ReadByteArray() },
                { typeof(char), reader => reader.ReadChar() },
                { typeof(DateTime), reader => reader.ReadDateTime() },
                { typeof(decimal), reader => reader.ReadDecimal() },
                { typeof(double), reader => reader.ReadDouble() },
                { typeof(float), reader => reader.ReadSingle() },
                { typeof(Guid), reader => reader.ReadGuid() },
                { typeof(int), reader => reader.ReadInt32() },
                { typeof(long), reader => reader.ReadInt64() },
                { typeof(short), reader => reader.ReadInt16() },
                { typeof(string), reader => reader.ReadString() },
                // Geography Data Type
                { typeof(SqlGeography), reader => reader.ReadSqlGeography() },
                // Geometry Data Type
                { typeof(SqlGeometry), reader => reader.ReadSqlGeometry() },
                // HierarchyId Data Type
                { typeof(SqlHierarchyId), reader => reader.ReadSqlHierarchyId() },
                { typeof(SqlGuid), reader => reader.ReadSqlGuid() },
                { typeof(TimeSpan), reader => reader.ReadTimeSpan() },
                { typeof(SortTransformGuid), reader => reader.ReadSortTransformGuid() },
            };

            // Every comparer goes through Compare, so nulls sort last for all types; strings use
            // the space-first ordinal order, byte arrays use length then content, and the two
            // spatial types get null, which means no key comparer for such columns.
            _keyComparers = new Dictionary<Type, Func<object, object, int>>
            {
                // ReSharper disable PossibleInvalidCastException
                { typeof(bool), (left, right) => Compare<bool>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(byte), (left, right) => Compare<byte>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(byte[]), (left, right) => Compare<byte[]>(left, right, CompareByteArrays) },
                { typeof(char), (left, right) => Compare<char>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(DateTime), (left, right) => Compare<DateTime>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(decimal), (left, right) => Compare<decimal>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(double), (left, right) => Compare<double>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(float), (left, right) => Compare<float>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(Guid), (left, right) => Compare<Guid>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(int), (left, right) => Compare<int>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(long), (left, right) => Compare<long>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(short), (left, right) => Compare<short>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(string), (left, right) => Compare<string>(left, right, CompareStrings) },
                // Geography Data Type
                { typeof(SqlGeography), null },
                // Geometry Data Type
                { typeof(SqlGeometry), null },
                // HierarchyId Data Type
                { typeof(SqlHierarchyId), (left, right) => Compare<SqlHierarchyId>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(SqlGuid), (left, right) => Compare<SqlGuid>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(SortTransformGuid), (left, right) => Compare<SortTransformGuid>(left, right, (l, r) => l.CompareTo(r)) },
                { typeof(TimeSpan), (left, right) => Compare<TimeSpan>(left, right, (l, r) => l.CompareTo(r)) },
                // ReSharper restore PossibleInvalidCastException
            };
        }

        #endregion
    }
}
