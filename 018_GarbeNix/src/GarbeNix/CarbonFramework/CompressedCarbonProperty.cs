using System;
using System.Diagnostics;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    ///     A property value whose key and type name are stored as compact keys.
    /// </summary>
    [DebuggerDisplay("{PropertyKey} ({Value} | {TypeName})")]
    public struct CompressedCarbonProperty : ICarbonProperty, IEquatable<ICarbonProperty>
    {
        /// <summary>
        /// Key and type name are held as int keys and resolved back to strings only when read, so
        /// each instance stores two ints and one string reference.
        /// </summary>
        private readonly int _propertyKey;
        private readonly int _typeNameKey;
        private readonly string _value;

        /// <summary>
        ///     Constructs a new <see cref="CompressedCarbonProperty" /> with the given values.
        /// </summary>
        /// <param name="propertyKey">The compact key for the property being captured.</param>
        /// <param name="typeNameKey">The compact key for the type name of the value.</param>
        /// <param name="value">The string value of the property.</param>
        internal CompressedCarbonProperty(int propertyKey, int typeNameKey, string value)
        {
            _value = value;
            _typeNameKey = typeNameKey;
            _propertyKey = propertyKey;
        }

        #region Member Implementation: IEquatable<ICarbonProperty>

        /// <summary>
        ///     Checks if the given <see cref="ICarbonProperty" /> has equal values to this one.
        /// </summary>
        /// <param name="other">The <see cref="ICarbonProperty" /> to compare with the current object.</param>
        /// <returns>
        ///     <see langword="true" /> if the given <see cref="ICarbonProperty" /> has equal values to this one.
        ///     Otherwise, <see langword="false" />.
        /// </returns>
        public bool Equals(ICarbonProperty other)
        {
            // PropertyKey is not compared, so two properties with different keys but the same type
            // name and value are equal.
            return other != null && other.TypeName == TypeName && other.Value == Value;
        }

        #endregion

        #region Member Implementation: ICarbonProperty

        /// <summary>
        ///     Gets the key of the property.
        /// </summary>
        public string PropertyKey
        {
            get { return CarbonComparison.TypeNameIndex.GetName(_propertyKey); }
        }

        /// <summary>
        ///     Gets the type name of the property.
        /// </summary>
        public string TypeName
        {
            get { return CarbonComparison.TypeRegistry.GetName(_typeNameKey); }
        }

        /// <summary>
        ///     Gets the string value of the property.
        /// </summary>
        public string Value
        {
            get { return _value; }
        }

        #endregion

        #region Member Definition: object

        /// <summary>
        ///     Checks value equality on this <see cref="ICarbonProperty" />.
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        /// <returns>
        ///     <see langword="true" /> if the specified <see cref="object" /> is equal to the current
        ///     <see cref="ICarbonProperty" />.
        /// </returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as ICarbonProperty);
        }

        /// <summary>
        ///     A hash value based on the contents of this <see cref="ICarbonProperty" />.
        /// </summary>
        /// <returns>
        ///     A 32-bit signed integer that is the hash code for this <see cref="ICarbonProperty" />.
        /// </returns>
        public override int GetHashCode()
        {
            // The hash mixes only the type key and the value, matching Equals, which also ignores
            // the property key.
            return _typeNameKey ^ (Value == null ? 0 : Value.GetHashCode());
        }

        #endregion

        public static bool operator ==(CompressedCarbonProperty left, CompressedCarbonProperty right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(CompressedCarbonProperty left, CompressedCarbonProperty right)
        {
            return !(left == right);
        }
    }
}
