using System;
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Sql
{
    /// <summary>
    /// Extension methods that this assembly's callers use on column types and on SQL Server major
    /// version numbers.
    /// </summary>
    internal static class TypeAndVersionExtensions
    {
        /// <summary>
        /// True for the integral and floating point types and decimal.
        /// </summary>
        public static bool IsNumeric(this Type type)
        {
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                case TypeCode.Single:
                case TypeCode.Double:
                case TypeCode.Decimal:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Maps a SQL Server major version number (8 for SQL Server 2000 up to 14 for SQL Server
        /// 2017) to its <see cref="SqlServerVersion"/>; any other number gives Unknown.
        /// </summary>
        public static SqlServerVersion ToSqlServerVersion(this int majorVersion)
        {
            switch (majorVersion)
            {
                case 8:
                    return SqlServerVersion.Sql2000;
                case 9:
                    return SqlServerVersion.Sql2005;
                case 10:
                    return SqlServerVersion.Sql2008;
                case 11:
                    return SqlServerVersion.Sql2012;
                case 12:
                    return SqlServerVersion.Sql2014;
                case 13:
                    return SqlServerVersion.Sql2016;
                case 14:
                    return SqlServerVersion.Sql2017;
                default:
                    return SqlServerVersion.Unknown;
            }
        }
    }
}
