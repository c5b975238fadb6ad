/*
 * Reads one column of the current IDataReader row without failing on short rows or nulls. Each
 * helper returns its type's default (null, 0 or false) when the index is at or past FieldCount or
 * the value is DBNull.
 */
using System;
using System.Data;

namespace Garvibex.SchemaEngine.Helper
{
    internal static class DataReaderExtensions
    {
        public static String GetStringIfAvailable(this IDataReader reader, int fieldIndex)
        {
            // The && short-circuits, so IsDBNull is only reached for an index below FieldCount.
            return reader.FieldCount > fieldIndex && !reader.IsDBNull(fieldIndex)
                       ? reader.GetString(fieldIndex)
                       : null;
        }

        public static int GetInt32IfAvailable(this IDataReader reader, int fieldIndex)
        {
            return reader.FieldCount > fieldIndex && !reader.IsDBNull(fieldIndex)
                       ? reader.GetInt32(fieldIndex)
                       : 0;
        }

        public static bool GetBooleanIfAvailable(this IDataReader reader, int fieldIndex)
        {
            return reader.FieldCount > fieldIndex && !reader.IsDBNull(fieldIndex) && reader.GetBoolean(fieldIndex);
        }

        public static byte GetByteIfAvailable(this IDataReader reader, int fieldIndex)
        {
            return reader.FieldCount > fieldIndex && !reader.IsDBNull(fieldIndex)
                       ? reader.GetByte(fieldIndex)
                       : (byte) 0;
        }
    }
}
