using System;
using System.Globalization;

namespace GarbeNix.DataGeneration.CustomDataTypes
{
    /// <summary>
    /// A class to wrap a char type to make it easier to use to generate test data. 
    /// </summary>
    public sealed class AsciiChar : IConvertible
    {
        /// <summary>
        /// Null means no value is set; the conversion methods then fall back to code 0.
        /// </summary>
        private char? _value;

        /// <summary>
        /// The lowest possible ASCII char value.
        /// </summary>
        public const char MinValue = '\0'; // \u0000 is 0

        /// <summary>
        /// The highest possible ASCII char value.
        /// </summary>
        public const char MaxValue = '\u0080'; // \u0080 is 128

        /// <summary>
        /// The char value that wraps the char type.
        /// </summary>
        /// <value>The value.</value>
        public char? Value
        {
            get { return _value; }
            set
            {
                // Null is always allowed; only a set value is checked against the 0 to 128 range.
                if (value != null)
                {
                    // Example: 'A' (65) is accepted, while 'é' (233) throws and leaves the old
                    // value unchanged.
                    if (value < MinValue || value > MaxValue)
                    {
                        throw new ArgumentOutOfRangeException(Properties.Strings.AsciiCharSettings_MaxValue_The_ASCII_character_code_must_not_be_less_than_zero_or_greater_than_128_);
                    }
                }

                _value = value;
            }
        }

        /// <summary>
        /// Gets or sets the max character.
        /// </summary>
        /// <value>The max character.</value>
        public char MaxCharacter { get; set; }

        /// <summary>
        /// Gets or sets the min character.
        /// </summary>
        /// <value>The min character.</value>
        public char MinCharacter { get; set; }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // A null value gives an empty string, while ToString(provider) gives a character with
            // code 0 instead.
            if (!Value.HasValue)
            {
                return string.Empty;
            }

            return Value.Value.ToString(CultureInfo.CurrentCulture);
        }

        #region IConvertible

        /// <summary>
        /// Returns the <see cref="T:System.TypeCode"/> for this instance.
        /// </summary>
        /// <returns>
        /// The enumerated constant that is the <see cref="T:System.TypeCode"/> of the class or value type that implements this interface.
        /// </returns>
        public TypeCode GetTypeCode()
        {
            // The type code is Char, so code that switches on GetTypeCode treats this like a plain
            // char.
            return TypeCode.Char;
        }
        /// <summary>
        /// Converts the value of the current object to a <see cref="T:System.Boolean"/> object using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Boolean"/> object that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public bool ToBoolean(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to a boolean.");
        }
        /// <summary>
        /// Converts the value of the current object to a Unicode character using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A Unicode character that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public char ToChar(IFormatProvider provider)
        {
            // A null value converts to code 0 rather than throwing.
            return Value ?? '\0';
        }
        /// <summary>
        /// Converts the value of the current object to an 8-bit signed integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// An 8-bit signed integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public sbyte ToSByte(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to an SByte.");
        }
        /// <summary>
        /// Converts the value of the current object to an 8-bit unsigned integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// An 8-bit unsigned integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public byte ToByte(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to a Byte.");
        }
        /// <summary>
        /// Converts the value of the current object to a 16-bit signed integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 16-bit signed integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public short ToInt16(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to an Int16.");
        }
        /// <summary>
        /// Converts the value of the current object to a 16-bit unsigned integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 16-bit unsigned integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public ushort ToUInt16(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to an UInt16.");
        }
        /// <summary>
        /// Converts the value of the current object to a 32-bit signed integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 32-bit signed integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public int ToInt32(IFormatProvider provider)
        {
            // The char widens to its code, for example 'A' becomes 65; null becomes 0.
            return Value ?? 0;
        }
        /// <summary>
        /// Converts the value of the current object to a 32-bit unsigned integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 32-bit unsigned integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public uint ToUInt32(IFormatProvider provider)
        {
            return Value ?? 0u;
        }
        /// <summary>
        /// Converts the value of the current object to a 64-bit signed integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 64-bit signed integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public long ToInt64(IFormatProvider provider)
        {
            return Value ?? 0;
        }
        /// <summary>
        /// Converts the value of the current object to a 64-bit unsigned integer using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A 64-bit unsigned integer that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public ulong ToUInt64(IFormatProvider provider)
        {
            return Value ?? 0UL;
        }
        /// <summary>
        /// Converts the value of the current object to a single-precision floating-point number using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A single-precision floating-point number that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public float ToSingle(IFormatProvider provider)
        {
            return Value ?? 0;
        }
        /// <summary>
        /// Converts the value of the current object to a double-precision floating-point number using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A double-precision floating-point number that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public double ToDouble(IFormatProvider provider)
        {
            return Value ?? 0;
        }
        /// <summary>
        /// Converts the value of the current object to a <see cref="T:System.Decimal"/> number using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Decimal"/> number that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public decimal ToDecimal(IFormatProvider provider)
        {
            // MinValue is code 0, so a null value converts to 0m, the same as the other numeric
            // conversions.
            return Value ?? MinValue;
        }
        /// <summary>
        /// Converts the value of the current object to a <see cref="T:System.DateTime"/> object using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.DateTime"/> instance that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public DateTime ToDateTime(IFormatProvider provider)
        {
            throw new InvalidCastException("A char type cannot be cast to a DateTime.");
        }
        /// <summary>
        /// Converts the value of the current object to its equivalent string representation using the specified culture-specific format information.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents the converted value.
        /// </returns>
        /// <param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        public string ToString(IFormatProvider provider)
        {
            if (!Value.HasValue)
            {
                // A null value is formatted as the code 0 character, not as an empty string.
                return MinValue.ToString(provider);
            }

            return Value.Value.ToString(provider);
        }
        /// <summary>
        /// Converts the value of the current object to an object of the specified type that has an equivalent value, using the specified culture-specific formatting information.
        /// </summary>
        /// <returns>
        /// An object whose type is <paramref name="conversionType"/> and whose value is equivalent to the value of the current object.
        /// </returns>
        /// <param name="conversionType">
        /// The type to which the value of the current object is converted. 
        /// </param><param name="provider">
        /// An object that supplies culture-specific formatting information.
        /// </param>
        /// <exception cref="T:System.InvalidCastException">
        /// The conversion is not supported. 
        /// </exception>
        public object ToType(Type conversionType, IFormatProvider provider)
        {
            if (conversionType == null)
            {
                throw new ArgumentNullException("conversionType");
            }

            // the proper method is to use a TypeCode switch routine, but since GetTypeCode() on this type returns Char, we'd never reach
            // some of the more complicated types.
            if (conversionType == typeof(bool)) return ToBoolean(provider);
            // Types are checked one by one because GetTypeCode always reports Char and cannot be
            // used to choose the target.
            if (conversionType == typeof(char)) return ToChar(provider);
            if (conversionType == typeof(sbyte)) return ToSByte(provider);
            if (conversionType == typeof(byte)) return ToByte(provider);
            if (conversionType == typeof(short)) return ToInt16(provider);
            if (conversionType == typeof(ushort)) return ToUInt16(provider);
            if (conversionType == typeof(int)) return ToInt32(provider);
            if (conversionType == typeof(uint)) return ToUInt32(provider);
            if (conversionType == typeof(long)) return ToInt64(provider);
            if (conversionType == typeof(ulong)) return ToUInt64(provider);
            if (conversionType == typeof(float)) return ToSingle(provider);
            if (conversionType == typeof(double)) return ToDouble(provider);
            if (conversionType == typeof(decimal)) return ToDecimal(provider);
            if (conversionType == typeof(DateTime)) return ToDateTime(provider);
            if (conversionType == typeof(string)) return ToString(provider);

            // Any other target, including nullable types and object, throws.
            throw new InvalidCastException(string.Format(CultureInfo.CurrentCulture, "This AsciiChar could not be cast to the type {0}.", conversionType));
        }

        #endregion
    }
}
