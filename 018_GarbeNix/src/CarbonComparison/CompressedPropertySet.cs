using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Text;
using GarbeNix.CarbonFramework;

namespace CarbonComparison
{
    /// <summary>
    ///     A read-only collection of <see cref="ICarbonProperty" />s for use in memory-restricted environments.
    /// </summary>
    internal class CompressedPropertySet : ICarbonPropertySet
    {
        #region CompressedPropertyItem enclosed type

        /// <summary>
        /// TypeKey selects how ValueOffset is read: a parsed integer for short, int and byte, 1 or
        /// 0 for bool, otherwise a byte offset into the value buffer or NullIndex or EmptyIndex.
        /// </summary>
        private struct CompressedPropertyItem
        {
            public readonly int TypeKey;
            public readonly int ValueOffset;

            public CompressedPropertyItem(int typeKey, int valueOffset)
            {
                TypeKey = typeKey;
                ValueOffset = valueOffset;
            }
        }

        #endregion

        private static readonly string FalseString =
            false.ToString(CultureInfo.InvariantCulture);

        private static readonly string TrueString = true.ToString(CultureInfo.InvariantCulture);
        private static readonly int BooleanTypeKey = TypeRegistry.GetByName(typeof (bool).FullName);
        private static readonly int ByteTypeKey = TypeRegistry.GetByName(typeof (byte).FullName);
        private static readonly int Int16TypeKey = TypeRegistry.GetByName(typeof (short).FullName);
        private static readonly int Int32TypeKey = TypeRegistry.GetByName(typeof (int).FullName);
        private const string SetNotSupportedMessage = "Cannot set properties on a CompressedCarbonPropertySet";

        /// <summary>
        /// Both markers are negative so they can never collide with a real offset, which starts at
        /// 0.
        /// </summary>
        private const int EmptyIndex = -2;
        private const int NullIndex = -1;
        private readonly Dictionary<int, CompressedPropertyItem> _items;
        /// <summary>
        /// Stays null when no text value was written; CreateProperty only reaches this buffer for
        /// items with a real offset, which exist only when the buffer was filled.
        /// </summary>
        private byte[] _valueStore;

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
            Justification = "False positive.")]
        public CompressedPropertySet(ICarbonPropertySet properties)
        {
            // Dictionary writes below use the indexer, so a repeated property key keeps the last
            // property seen instead of throwing.
            _items = new Dictionary<int, CompressedPropertyItem>(properties.Count);
            // Deduplicates text values: each distinct value gets a sequential key in first-seen
            // order, and that key indexes into offsets.
            var values = new TypeNameIndex();
            var offsets = new List<int>();
            using(var stream = new MemoryStream())
            {
                using(var writer = new BinaryWriter(stream, Encoding.UTF8))
                {
                    foreach(var property in properties)
                    {
                        var propertyKey =
                            global::CarbonComparison.TypeNameIndex.GetByName(property.PropertyKey);
                        var typeKey =
                            TypeRegistry.GetByName(property.TypeName);
                        // Numeric and boolean types are kept inline in the item, so their text is
                        // never written to the buffer.
                        var isValueType = typeKey == Int16TypeKey ||
                                          typeKey == Int32TypeKey ||
                                          typeKey == BooleanTypeKey ||
                                          typeKey == ByteTypeKey;
                        var isNullOrEmpty = string.IsNullOrEmpty(property.Value);
                        // IsNewValue registers the value as a side effect, so it must be called
                        // exactly once per new value and only when a matching offset is added
                        // next, keeping the value keys and the offsets list in step.
                        if(!isValueType && !isNullOrEmpty &&
                            values.IsNewValue(property.Value))
                        {
                            // The position is taken before the write, so it points at the length
                            // prefix that ReadString needs. For example, writing "ab" then "xyz"
                            // gives offsets 0 and 3, since each short string takes one prefix byte
                            // plus its UTF-8 bytes.
                            offsets.Add((int) stream.Position);
                            writer.Write(property.Value);
                        }
                        if(typeKey == Int16TypeKey ||
                            typeKey == Int32TypeKey ||
                            typeKey == ByteTypeKey)
                        {
                            // The number is stored directly in ValueOffset; int.Parse throws on
                            // null, empty or non-integer text, and on anything outside the int
                            // range, so every such value must be a valid int.
                            _items[propertyKey] = new CompressedPropertyItem(
                                typeKey,
                                int.Parse(property.Value, CultureInfo.InvariantCulture));
                        }
                        else if(typeKey == BooleanTypeKey)
                        {
                            // Only an exact ordinal match with "True" becomes 1; any other text,
                            // including "true" or null, is stored as 0 and reads back as False.
                            _items[propertyKey] = new CompressedPropertyItem(
                                typeKey,
                                string.Equals(property.Value, TrueString,
                                    StringComparison.Ordinal)
                                    ? 1
                                    : 0);
                        }
                        else
                        {
                            switch(property.Value)
                            {
                            case null:
                                _items[propertyKey] = new CompressedPropertyItem(
                                    typeKey, NullIndex);
                                break;
                            case "":
                                _items[propertyKey] = new CompressedPropertyItem(
                                    typeKey, EmptyIndex);
                                break;
                            default:
                                // Same or duplicate text shares one offset, because GetKey returns
                                // the key assigned when the text was first seen.
                                _items[propertyKey] = new CompressedPropertyItem(
                                    typeKey, offsets[values.GetKey(property.Value)]);
                                break;
                            }
                        }
                    }

                    // With no text written, the buffer stays null rather than becoming an empty
                    // array.
                    if (stream.Position > 0)
                    {
                        _valueStore = stream.ToArray();
                    }
                    return;
                }
            }
        }

        #region Member Implementation: ICarbonPropertySet

        /// <summary>
        ///     Gets the count of the <see cref="ICarbonProperty" />s in this set.
        /// </summary>
        public int Count
        {
            get { return _items.Count; }
        }

        /// <summary>
        ///     Gets whether this <see cref="ICarbonPropertySet" /> stores its values in a compressed manner.
        /// </summary>
        public bool IsCompressed
        {
            get { return true; }
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="ICarbonProperty" />
        ///     instance.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>Value of the given property.</returns>
        public ICarbonProperty this[string propertyKey]
        {
            get
            {
                var key =
                    global::CarbonComparison.TypeNameIndex.GetByName(propertyKey);
                // A missing key makes the dictionary indexer throw KeyNotFoundException, so
                // GetProperty and the Get methods do not return null for absent keys.
                return CreateProperty(_items[key], key, null, null);
            }
        }

        /// <summary>
        ///     Checks if this <see cref="ICarbonPropertySet" /> has a particular property stored in it.
        /// </summary>
        /// <param name="propertyKey">Key pertaining to a special property.</param>
        /// <returns>
        ///     <see langword="true" /> if this <see cref="ICarbonPropertySet" /> stores this property.
        ///     Otherwise, <see langword="false" />.
        /// </returns>
        /// <exception cref="ArgumentNullException">The supplied <paramref name="propertyKey" /> is <see langword="null" />.</exception>
        /// <exception cref="ArgumentException">
        ///     The given <paramref name="propertyKey" /> may not be
        ///     <see cref="String.Empty" /> or whitespace.
        /// </exception>
        /// <exception cref="ArgumentException">The given <paramref name="propertyKey" /> contains invalid characters.</exception>
        public bool HasProperty(string propertyKey)
        {
            return _items.ContainsKey(global::CarbonComparison.TypeNameIndex.GetByName(propertyKey));
        }

        /// <summary>
        ///     Returns an <see cref="IEnumerator{T}" /> instance that can be used to iterate over the
        ///     <see cref="ICarbonProperty" />s contained in this <see cref="ICarbonPropertySet" />.
        /// </summary>
        /// <returns>An instance of <see cref="IEnumerator{T}" />.</returns>
        public IEnumerator<ICarbonProperty> GetEnumerator()
        {
            // A single stream and reader are shared across the whole enumeration, and
            // CreateProperty moves the stream position for each item; they are disposed only when
            // enumeration ends or the enumerator is disposed.
            if(_valueStore != null)
            {
                using(var stream = new MemoryStream(_valueStore))
                {
                    using(var reader = new BinaryReader(stream, Encoding.UTF8))
                    {
                        foreach(var entry in _items)
                        {
                            yield return CreateProperty(entry.Value, entry.Key, stream, reader);
                        }
                        // Stops here so items are not yielded a second time by the loop below.
                        yield break;
                    }
                }
            }
            foreach(var entry in _items)
            {
                yield return CreateProperty(entry.Value, entry.Key, null, null);
            }
        }

        #region ICarbonPropertySet Members

        /// <summary>
        ///     Removes the given <see cref="ICarbonProperty" /> from this <see cref="ICarbonPropertySet" />.
        /// </summary>
        /// <param name="propertyKey">Key to the <see cref="ICarbonProperty" /> being removed.</param>
        public void Remove(string propertyKey)
        {
            // Remove changes the set even though every Set method refuses changes; the buffer is
            // dropped only when the last item is removed, since other items may still point into
            // it.
            _items.Remove(global::CarbonComparison.TypeNameIndex.GetByName(propertyKey));
            if(_items.Count == 0)
            {
                _valueStore = null;
            }
        }

        /// <summary>
        ///     Gets the <see cref="ICarbonProperty" /> with the given key.
        /// </summary>
        /// <param name="propertyKey">Key to the <see cref="ICarbonProperty" /> being retrieved.</param>
        /// <param name="property">
        ///     The <see cref="ICarbonProperty" /> with the given key, if found. Otherwise,
        ///     <see langword="null" />.
        /// </param>
        public bool TryGetValue(string propertyKey, out ICarbonProperty property)
        {
            var key = global::CarbonComparison.TypeNameIndex.GetByName(propertyKey);
            CompressedPropertyItem item;
            if(_items.TryGetValue(key, out item))
            {
                property = CreateProperty(item, key, null, null);
                return true;
            }
            property = null;
            return false;
        }

        /// <summary>
        ///     Gets the <see cref="ICarbonProperty" /> with the given key.
        /// </summary>
        /// <param name="propertyKey">Key to the <see cref="ICarbonProperty" /> being retrieved.</param>
        /// <returns>
        ///     The <see cref="ICarbonProperty" />, if one exists with the given key. Otherwise,
        ///     <see langword="null" />.
        /// </returns>
        public ICarbonProperty GetProperty(string propertyKey)
        {
            return this[propertyKey];
        }

        /// <summary>
        ///     Gets the <see cref="ICarbonProperty" /> object with the given key.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">
        ///     The <see cref="ICarbonProperty" /> object requested by the given <paramref name="propertyKey" />,
        ///     if found. Otherwise, <see langword="null" />.
        /// </param>
        /// <returns>
        ///     <see langword="true" /> if the property in question exists and is of the appropriate type, otherwise,
        ///     <see langword="false" />.
        /// </returns>
        public bool TryGetProperty(string propertyKey, out ICarbonProperty value)
        {
            return TryGetValue(propertyKey, out value);
        }

        #endregion

        #region Enumerable Type-specific ICarbonPropertySet Members

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="bool" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetBoolean(string propertyKey, out bool value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(bool);
                return false;
            }
            // Boolean.TryParse ignores case, so the stored "True" and "False" both parse.
            return Boolean.TryParse(property.Value, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="byte" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetByte(string propertyKey, out byte value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(byte);
                return false;
            }
            return Byte.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="char" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetChar(string propertyKey, out char value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(char);
                return false;
            }
            return Char.TryParse(property.Value, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="DateTime" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetDateTime(string propertyKey, out DateTime value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(DateTime);
                return false;
            }
            return DateTime.TryParse(property.Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind,
                out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="decimal" />
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetDecimal(string propertyKey, out decimal value)
        {
            ICarbonProperty property;
            if(!TryGetValue(propertyKey, out property))
            {
                value = default(decimal);
                return false;
            }
            return Decimal.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="double" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetDouble(string propertyKey, out double value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(double);
                return false;
            }
            return Double.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="short" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetInt16(string propertyKey, out short value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(short);
                return false;
            }
            return Int16.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as an <see cref="int" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetInt32(string propertyKey, out int value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(int);
                return false;
            }
            return Int32.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="long" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetInt64(string propertyKey, out long value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(long);
                return false;
            }
            return Int64.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="float" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetSingle(string propertyKey, out float value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(float);
                return false;
            }
            return Single.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="string" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetString(string propertyKey, out string value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(string);
                return false;
            }
            value = property.Value;
            return true;
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="TypeCode" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="value">The found value, or the default value if not found or not of the right type.</param>
        public bool TryGetTypeCode(string propertyKey, out TypeCode value)
        {
            ICarbonProperty property;

            if(!TryGetValue(propertyKey, out property))
            {
                value = default(TypeCode);
                return false;
            }
            // Enum.TryParse is case-sensitive here and also accepts numeric text.
            return Enum.TryParse<TypeCode>(property.Value, out value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="bool" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="bool" />.</returns>
        public bool GetBoolean(string propertyKey)
        {
            return Boolean.Parse(this[propertyKey].Value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="byte" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="byte" />.</returns>
        public byte GetByte(string propertyKey)
        {
            return byte.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="char" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="char" />.</returns>
        public char GetChar(string propertyKey)
        {
            return char.Parse(this[propertyKey].Value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="DateTime" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="DateTime" />.</returns>
        public DateTime GetDateTime(string propertyKey)
        {
            return DateTime.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture,
                DateTimeStyles.RoundtripKind);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="decimal" />
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="decimal" />.</returns>
        public decimal GetDecimal(string propertyKey)
        {
            return decimal.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="double" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="double" />.</returns>
        public double GetDouble(string propertyKey)
        {
            return double.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="short" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="short" />.</returns>
        public short GetInt16(string propertyKey)
        {
            return short.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as an <see cref="int" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as an <see cref="int" />.</returns>
        public int GetInt32(string propertyKey)
        {
            return int.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="long" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="long" />.</returns>
        public long GetInt64(string propertyKey)
        {
            return long.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="float" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="float" />.</returns>
        public float GetSingle(string propertyKey)
        {
            return float.Parse(this[propertyKey].Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="string" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property.</returns>
        public string GetString(string propertyKey)
        {
            return this[propertyKey].Value;
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <see cref="TypeCode" />.
        /// </summary>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <returns>The value of the given property cast as a <see cref="TypeCode" />.</returns>
        public TypeCode GetTypeCode(string propertyKey)
        {
            // Enum.Parse is case-sensitive, and unlike the Try form it throws on unknown names.
            return (TypeCode) Enum.Parse(typeof (TypeCode), this[propertyKey].Value);
        }

        /// <summary>
        ///     Gets the value of the <see cref="ICarbonProperty" /> with the given key as a <typeparamref name="T" />.
        /// </summary>
        /// <typeparam name="T">
        ///     A <see cref="Type" /> that implements "useful" primitive versions of the .NET
        ///     <see cref="IConvertible" /> interface.
        /// </typeparam>
        /// <param name="propertyKey">Key of the property to get.</param>
        /// <param name="defaultValue">The value to return if the specified property is not found.</param>
        public T Get<T>(string propertyKey, T defaultValue) where T : IConvertible
        {
            ICarbonProperty property;
            if(!TryGetValue(propertyKey, out property))
            {
                return defaultValue;
            }

            // Convert.ChangeType throws when the text cannot be converted, and it returns null for
            // a null value, which fails the unboxing cast when T is a value type.
            return (T) Convert.ChangeType(property.Value, typeof(T), CultureInfo.InvariantCulture);
        }

        #endregion

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region ICarbonPropertySet Mutatory Members

// To pacify the static code analysis inquisition gods...
#pragma warning disable 1591
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, bool value)
        {
            // Every mutator refuses the change, keeping the set read-only after construction.
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, byte value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, char value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, short value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, int value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, long value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, float value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, double value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, decimal value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, DateTime value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, string value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(string propertyKey, TypeCode value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void Set(ICarbonProperty property)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "CompressedCarbonPropertySet", Justification = "Is correct.")]
        public void SetEnum<T>(string propertyKey, T value)
        {
            throw new InvalidOperationException(SetNotSupportedMessage);
        }
        #pragma warning restore 1591
        #endregion

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
            Justification = "False positive.")]
        private ICarbonProperty CreateProperty(CompressedPropertyItem item, int propertyKey, Stream valueStream, BinaryReader reader)
        {
            var typeKey = item.TypeKey;
            // Integers come back as invariant text of the stored number; a byte 200 stored as 200
            // reads back as "200".
            if(typeKey == Int16TypeKey || typeKey == Int32TypeKey || typeKey == ByteTypeKey)
            {
                return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                    item.ValueOffset.ToString(CultureInfo.InvariantCulture));
            }
            if(typeKey == BooleanTypeKey)
            {
                return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                    item.ValueOffset == 1 ? TrueString : FalseString);
            }
            var itemOffset = item.ValueOffset;
            if(itemOffset == EmptyIndex)
            {
                return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                    string.Empty);
            }
            if(itemOffset == NullIndex)
            {
                return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                    null);
            }
            // A lookup without a shared reader opens a short-lived stream over the rest of the
            // buffer starting at this item's offset.
            if(reader == null)
            {
                using(var stream = new MemoryStream(_valueStore, itemOffset,
                    _valueStore.Length - itemOffset))
                {
                    using(var valueReader = new BinaryReader(stream, Encoding.UTF8))
                    {
                        return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                            valueReader.ReadString());
                    }
                }
            }
            // In the shared-reader path the stream must be repositioned before each read, because
            // the items are not visited in buffer order.
            valueStream.Position = itemOffset;
            return new CompressedCarbonProperty(propertyKey, item.TypeKey,
                reader.ReadString());
        }

        /// <summary>
        /// Here the names are value texts, not type names; keys start at 0 and grow by one for each
        /// new value, so they match positions in the offsets list.
        /// </summary>
        private class TypeNameIndex
        {
            private int _key;
            private readonly Dictionary<string, int> _namesToKeys = new Dictionary<string, int>();

            public int GetKey(string typeName)
            {
                // Throws KeyNotFoundException when the value was never registered through
                // IsNewValue.
                return _namesToKeys[typeName];
            }

            public bool IsNewValue(string typeName)
            {
                if(_namesToKeys.ContainsKey(typeName))
                {
                    return false;
                }
                _namesToKeys.Add(typeName, _key++);
                return true;
            }
        }
    }
}
