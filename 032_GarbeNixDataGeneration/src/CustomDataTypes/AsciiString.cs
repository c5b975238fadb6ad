using System;
using System.Globalization;
using System.Linq;

namespace GarbeNix.DataGeneration.CustomDataTypes
{
    /// <summary>
    /// A class to wrap a string type to make it easier to use to generate test data.
    /// </summary>
    public sealed class AsciiString : IConvertible
    {
        /// <summary>
        /// A stored value is either null or made only of characters with codes 0 to 128.
        /// </summary>
        private string _value;

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>The value.</value>
        public string Value
        {
            get { return _value; }
            set
            {
                // Null is stored directly and is not validated.
                if (value == null)
                {
                    _value = null;
                    return;
                }

                // We validate data entry to our own ASCII format the same way that we validate it for normal ASCII.
                if (value.Any(t => t < AsciiChar.MinValue || t > AsciiChar.MaxValue))
                {
                    // If any character is out of range, for example "Aé", the whole string is
                    // rejected and the old value stays.
                    throw new ArgumentOutOfRangeException("value", Properties.Strings.AsciiCharSettings_MaxValue_The_ASCII_character_code_must_not_be_less_than_zero_or_greater_than_128_);
                }

                _value = value;
            }
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // A null value returns null here, not an empty string.
            return Value;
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
            // This reports Char even though the value is a string, so code that switches on
            // GetTypeCode will treat it as a single character.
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Boolean.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Char.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an SByte.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Byte.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an Int16.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an UInt16.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an Int32.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an UInt32.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an Int64.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to an UInt64.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Single.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Double.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a Decimal.");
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
            throw new InvalidCastException("An AsciiString type cannot be cast to a DateTime.");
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
            // A null value returns null here, not an empty string.
            return Value == null ? null : Value.ToString(provider);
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

            // Only string succeeds; every other supported target calls a method that throws
            // InvalidCastException.
            if (conversionType == typeof(bool)) return ToBoolean(provider);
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

            // The message says AsciiChar even though this is an AsciiString.
            throw new InvalidCastException(string.Format(CultureInfo.CurrentCulture, "This AsciiChar could not be cast to the type {0}.", conversionType));
        }

        #endregion
    }
}
