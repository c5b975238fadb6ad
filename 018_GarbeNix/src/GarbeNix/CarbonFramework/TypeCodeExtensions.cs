using System;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides extension methods for <see cref="TypeCode"/>.
    /// </summary>
    public static class TypeCodeExtensions
    {
        /// <summary>
        /// Gets the type that a type code stands for.
        /// </summary>
        /// <param name="typeCode">The type code.</param>
        /// <param name="throwOnEmpty">Whether <see cref="TypeCode.Empty"/>, which stands for no type, throws;
        /// when false it gives null.</param>
        /// <returns>The type.</returns>
        /// <exception cref="ArgumentOutOfRangeException">The value is no type code, or is Empty while
        /// <paramref name="throwOnEmpty"/> is set.</exception>
        public static Type ToTypeInstance(this TypeCode typeCode, bool throwOnEmpty = false)
        {
            switch (typeCode)
            {
                case TypeCode.Empty:
                    if (throwOnEmpty)
                    {
                        throw new ArgumentOutOfRangeException("typeCode", typeCode, "TypeCode.Empty stands for no type.");
                    }

                    return null;
                case TypeCode.Object: return typeof(object);
                case TypeCode.DBNull: return typeof(DBNull);
                case TypeCode.Boolean: return typeof(bool);
                case TypeCode.Char: return typeof(char);
                case TypeCode.SByte: return typeof(sbyte);
                case TypeCode.Byte: return typeof(byte);
                case TypeCode.Int16: return typeof(short);
                case TypeCode.UInt16: return typeof(ushort);
                case TypeCode.Int32: return typeof(int);
                case TypeCode.UInt32: return typeof(uint);
                case TypeCode.Int64: return typeof(long);
                case TypeCode.UInt64: return typeof(ulong);
                case TypeCode.Single: return typeof(float);
                case TypeCode.Double: return typeof(double);
                case TypeCode.Decimal: return typeof(decimal);
                case TypeCode.DateTime: return typeof(DateTime);
                case TypeCode.String: return typeof(string);
                default:
                    throw new ArgumentOutOfRangeException("typeCode", typeCode, "The value is no type code.");
            }
        }
    }
}
