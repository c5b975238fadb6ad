/*
 * Holds a property value together with its key and type name, which are kept as integer keys from
 * TypeNameIndex and TypeRegistry and turned back into strings on each read. Equality and hashing
 * look only at the type and value, never at the key.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using CarbonComparison;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    [DebuggerDisplay("{PropertyKey} ({Value} | {TypeName})")]
    public class CarbonProperty : ICarbonProperty, IEquatable<ICarbonProperty>
    {
        #region Private Fields
        private readonly int _propertyKey;
        private readonly int _typeNameKey;
        private string _value;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// A null Type is recorded under the type name "Unknown"; otherwise the type's FullName is
        /// used.
        /// </summary>
        public CarbonProperty([Localizable(false)] string propertyKey, Type type, string value) : this(propertyKey, type != null ? type.FullName : "Unknown", value)
        {
        }

        /// <summary>
        /// The TypeCode is turned into a Type by ToTypeInstance and then handled by the Type
        /// overload.
        /// </summary>
        public CarbonProperty(string propertyKey, TypeCode typeCode, string value) : this(propertyKey, typeCode.ToTypeInstance(true), value)
        {
        }

        /// <summary>
        /// Key and type name are required, and null or empty throws; the value may be null.
        /// </summary>
        public CarbonProperty(string propertyKey, string typeName, string value)
        {
            if (string.IsNullOrEmpty(propertyKey))
            {
                throw new ArgumentNullException("propertyKey");
            }

            if (string.IsNullOrEmpty(typeName))
            {
                throw new ArgumentNullException("typeName");
            }

            Value = value;

            _typeNameKey = TypeRegistry.GetByName(typeName);
            _propertyKey = TypeNameIndex.GetByName(propertyKey);
        }
        #endregion

        #region Public Properties
        public string PropertyKey
        {
            get { return TypeNameIndex.GetName(_propertyKey); }
        }

        public string TypeName
        {
            get { return TypeRegistry.GetName(_typeNameKey); }
        }

        public string Value
        {
            get { return _value; }
            private set { _value = value; }
        }
        #endregion

        #region Public Methods and Operators
        public static bool operator !=(
            CarbonProperty left, 
            CarbonProperty right)
        {
            return !(left == right);
        }

        /// <summary>
        /// Reference-equal operands, including two nulls, are equal; a null left side with a
        /// non-null right is unequal, and otherwise ICarbonProperty equality decides.
        /// </summary>
        public static bool operator ==(
            CarbonProperty left, 
            CarbonProperty right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            return (object)left != null && left.Equals(right);
        }

        /// <summary>
        /// The key is ignored, so properties with keys "Width" and "Height" that both hold "10"
        /// under the same type name compare equal.
        /// </summary>
        public bool Equals(ICarbonProperty other)
        {
            return other != null && other.TypeName == TypeName && other.Value == Value;
        }

        /// <summary>
        /// Any object that is not an ICarbonProperty becomes null and compares unequal.
        /// </summary>
        public override bool Equals(object obj)
        {
            return Equals(obj as ICarbonProperty);
        }

        /// <summary>
        /// Combines the type's integer key with the value's hash, using 0 for a null value; like
        /// Equals, it leaves the property key out.
        /// </summary>
        public override int GetHashCode()
        {
            return _typeNameKey ^ (Value != null ? Value.GetHashCode() : 0);
        }
        #endregion
    }
}
