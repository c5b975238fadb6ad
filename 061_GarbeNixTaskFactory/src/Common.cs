/*
 * Static helpers shared by the task's components. The largest part, GetDtsTypeFromDataRecord,
 * turns a schema-table row into an SSIS pipeline buffer type with its length, precision and scale.
 * It relies on two parallel lookup tables that map managed types to buffer types and back by
 * shared index. The other helpers choose OLE DB or SqlClient classes from a connection manager's
 * creation name, bracket-quote table names, parse enums, read files and reach properties through
 * reflection.
 */
using System;
using System.CodeDom.Compiler;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Reflection;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;


namespace GarbeNix.TaskFactory
{
    using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
    public static class Common
    {
        public static bool TryParseEnum<T>(string value, out T enumValue)
        {
            // Any failure from ParseEnum, such as an unknown name, a null value or a T that is not
            // an enum, is swallowed and reported as false with enumValue set to default(T).
            try
            {
                enumValue = Common.ParseEnum<T>(value);
                return true;
            }
            catch (Exception)
            {
                enumValue = default(T);
                return false;
            }
        }

        public static T ParseEnum<T>(string value)
        {
            // Enum.Parse with this overload is case-sensitive and also accepts numeric strings, so
            // "7" parses even if no member has that value.
            return (T)Enum.Parse(typeof(T), value);
        }

        public static string GetFileContent(string fileName)
        {
            string content;
            // StreamReader detects the encoding from a byte order mark and otherwise reads UTF-8;
            // the reader is disposed before the text is returned.
            using (StreamReader file = new StreamReader(fileName))
            {
                content = file.ReadToEnd();
            }
            return content;
        }


        /// <summary>
        /// Use Reflection to run the property getter method against the iterated result.
        /// ugly, ugly method but whatchagunnado man!
        /// </summary>
        public static object GetPropertyViaReflection(object o, string property)
        {
            // NonPublic lets private instance properties be read too; static properties are not
            // found, and an unknown name makes InvokeMember throw.
            return o.GetType().InvokeMember(property, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.GetProperty, null, o, new object[] { });
        }

        /// <summary>
        /// Use Reflection to run the property setter method against the iterated result.
        /// ugly, ugly method but whatchagunnado man!
        /// </summary>
        public static void SetPropertyViaReflection(object o, string property, object value)
        {
            // Same lookup as the getter; value must be assignable to the property's type or
            // InvokeMember throws.
            o.GetType().InvokeMember(property, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.SetProperty, null, o, new object[] { value });
        }

        public static DbCommand GetCommand(ConnectionManager cm, string sql, DbConnection connection, int commandTimeout = 0)
        {
            // Forwards the connection manager's creation name to the string overload.
            return GetCommand(cm.CreationName, sql, connection, commandTimeout);
        }

        public static DbCommand GetCommand(string creationName, string sql, DbConnection connection, int commandTimeout = 0)
        {
            // The command is created by the connection itself, so its provider type matches the
            // connection; a CommandTimeout of 0 means wait indefinitely.
            DbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql;
            cmd.CommandTimeout = commandTimeout;
            return cmd;
        }

        public static DbDataAdapter GetDataAdapter(ConnectionManager cm, DbCommand cmd)
        {
            // The provider is chosen by searching the upper-cased creation name for "OLEDB";
            // anything else is treated as SqlClient. cmd must be of the matching command type,
            // because the as cast yields null otherwise.
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
                return new OleDbDataAdapter(cmd as OleDbCommand);

            return new SqlDataAdapter(cmd as SqlCommand);
        }

        public static DbParameter GetCommandParameter(ConnectionManager cm, string parameterName, int sqlType, int size)
        {
            // sqlType is cast to OleDbType or SqlDbType depending on the provider, so the caller
            // must pass a value of the matching enum; the same integer means different types in
            // the two enums.
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
                return new OleDbParameter(parameterName, (OleDbType)sqlType, size);

            return new SqlParameter(parameterName, (SqlDbType)sqlType, size);
        }

        public static DbParameter GetCommandParameter(ConnectionManager cm, string parameterName, object value)
        {
            // Same provider test as above, but here the parameter type is inferred from value.
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
                return new OleDbParameter(parameterName, value);

            return new SqlParameter(parameterName, value);
        }


        /// <summary>
        /// Narrows an SSIS buffer type to one found in the lookup tables below, e.g. DT_CY becomes
        /// DT_NUMERIC, DT_STR becomes DT_WSTR and DT_BOOL becomes DT_I4. IsLong is reset first and
        /// set only for DT_IMAGE, DT_TEXT and DT_NTEXT. Types not named in the switch pass through
        /// unchanged.
        /// </summary>
        [CLSCompliant(false)]
        public static DataType ConvertBufferDataTypeToFitManaged(DataType dt, ref bool IsLong)
        {
            IsLong = false;
            switch (dt)
            {
                case DataType.DT_I1:
                case DataType.DT_I2:
                case DataType.DT_I4:
                case DataType.DT_I8:
                case DataType.DT_UI1:
                case DataType.DT_UI2:
                case DataType.DT_UI4:
                case DataType.DT_UI8:
                case DataType.DT_R4:
                case DataType.DT_R8:
                case DataType.DT_NUMERIC:
                case DataType.DT_WSTR:
                case DataType.DT_BYTES:
                case DataType.DT_GUID:
                case DataType.DT_DBTIMESTAMP:
                case DataType.DT_DBTIME2:
                case DataType.DT_DBTIMESTAMPOFFSET:
                    return dt;
                case DataType.DT_CY:
                case DataType.DT_DECIMAL:
                    return DataType.DT_NUMERIC;
                case DataType.DT_DATE:
                case DataType.DT_FILETIME:
                case DataType.DT_DBDATE:
                case DataType.DT_DBTIMESTAMP2:
                    return DataType.DT_DBTIMESTAMP;
                case DataType.DT_BOOL:
                    return DataType.DT_I4;
                case DataType.DT_STR:
                    return DataType.DT_WSTR;
                case DataType.DT_DBTIME:
                    return DataType.DT_DBTIME2;
                case DataType.DT_IMAGE:
                    IsLong = true;
                    return DataType.DT_BYTES;
                case DataType.DT_TEXT:
                case DataType.DT_NTEXT:
                    IsLong = true;
                    return DataType.DT_WSTR;
                default:
                    return dt;
            }
        }

        /// <summary>
        /// Derives the buffer type and its sizing from one schema-table row, reading the
        /// ProviderType, DataType, IsLong, ColumnSize, NumericPrecision and NumericScale columns.
        /// ProviderType is read as a SqlDbType only when isSqlClient is true.
        /// </summary>
        public static void GetDtsTypeFromDataRecord(DataRow rowCurr, bool isSqlClient, ref DataType DtsType, ref int Length, ref int Precision, ref int Scale, ref int CodePage)
        {
            Type cSharpType = typeof(DBNull);

            // blank out all outputs
            DtsType = 0;
            Length = 0;
            Precision = 0;
            Scale = 0;
            CodePage = 0;

            try
            {
                // SqlClient user-defined types are carried as raw bytes.
                if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Udt)
                    DtsType = DataType.DT_BYTES;
                else
                {
                    cSharpType = GetRowType(rowCurr);
                    // TimeSpan and DateTime need the provider type to tell SQL Server time,
                    // datetime2 and date apart; other providers get DT_DBTIME and DT_DBTIMESTAMP.
                    if (cSharpType.Equals(typeof(TimeSpan)))
                    {
                        if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Time)
                            DtsType = DataType.DT_DBTIME2;
                        else
                            DtsType = DataType.DT_DBTIME;
                    }
                    else if (cSharpType.Equals(typeof(DateTime)))
                    {
                        if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.DateTime2)
                            DtsType = DataType.DT_DBTIMESTAMP2;
                        else if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Date)
                            DtsType = DataType.DT_DBDATE;
                        else
                            DtsType = DataType.DT_DBTIMESTAMP;
                    }
                    else
                        DtsType = DataRecordTypeToBufferType(cSharpType);
                }
            }
            catch (UnsupportedDataRecordTypeException)
            {
                // Unknown managed types fall back to Unicode text. This includes the
                // typeof(DBNull) that GetRowType returns when it cannot read a type.
                DtsType = DataType.DT_NTEXT;
            }
            // Columns flagged IsLong become BLOB types whatever their ColumnSize.
            if (Convert.ToBoolean(rowCurr["IsLong"]))
            {
                if (DtsType == DataType.DT_WSTR)
                    DtsType = DataType.DT_NTEXT;
                else if (DtsType == DataType.DT_BYTES)
                    DtsType = DataType.DT_IMAGE;
            }

            if (DtsType == DataType.DT_WSTR)
            {
                Length = Convert.ToInt32(rowCurr["ColumnSize"]);
                // DT_WSTR is limited to 1 to 4000 characters; an unknown size (0 or less) or a
                // larger one, say 5000, turns the column into DT_NTEXT with Length 0.
                if (Length <= 0 || Length > 4000)
                {
                    Length = 0;
                    DtsType = DataType.DT_NTEXT;
                }
            }
            else if (DtsType == DataType.DT_BYTES)
            {
                Length = Convert.ToInt32(rowCurr["ColumnSize"]);
                // Same rule for bytes with an 8000 limit, falling back to DT_IMAGE.
                if (Length <= 0 || Length > 8000)
                {
                    Length = 0;
                    DtsType = DataType.DT_IMAGE;
                }
            }
            else if (DtsType == DataType.DT_NUMERIC)
            {
                try
                {
                    // A DBNull or unconvertible precision throws here and defaults to 38.
                    Precision = Convert.ToInt16(rowCurr["NumericPrecision"], CultureInfo.InvariantCulture);
                }
                catch (SystemException)
                {
                    Precision = 38;
                }
                try
                {
                    Scale = Convert.ToInt16(rowCurr["NumericScale"], CultureInfo.InvariantCulture);
                }
                catch (SystemException)
                {
                    // 255 lies outside 0 to 37, so an unreadable scale always goes through the
                    // rescaling step below.
                    Scale = 255;
                }
                // A 0/0 pair is left as is; otherwise a precision outside 1 to 38 is clamped to
                // 38.
                if (Precision != 0 || Scale != 0)
                {
                    if (Precision < 1 || Precision > 38)
                        Precision = 38;
                }

                // Rescaling for an invalid scale. Precision 10 gives scale 10 and precision 20.
                // Precision 30 gives scale 8 and precision 38. Precision 38 gives scale 0, which
                // is raised to the minimum of 4.
                if (Scale < 0 || Scale > 37)
                {
                    if (Precision <= 19)
                    {
                        Scale = Precision;
                        Precision = Scale * 2;
                    }
                    else
                    {
                        Scale = 38 - Precision;
                        Precision = 38;
                        if (Scale < 4)
                            Scale = 4;
                    }
                }
            }
            else if (DtsType == DataType.DT_DBTIME2 || DtsType == DataType.DT_DBTIMESTAMP2 || DtsType == DataType.DT_DBTIMESTAMPOFFSET)
            {
                // datetime2, time and datetimeoffset keep a fractional-second scale of 0 to 7;
                // anything out of range or unreadable becomes 7.
                try
                {
                    Scale = Convert.ToInt16(rowCurr["NumericScale"], CultureInfo.InvariantCulture);
                    if (Scale < 0 || Scale > 7)
                        Scale = 7;
                }
                catch (SystemException)
                {
                    Scale = 7;
                }
            }
        }

        /// <summary>
        /// Returns the name of the schema-table column that flags identity columns, not a table
        /// column name: IsAutoIncrement when the metadata has it, else IsIdentity.
        /// </summary>
        public static string GetIdentityColumnName(DataTable destinationMetaData)
        {
            string columnMetaDataIdentifier = "IsIdentity";
            if (destinationMetaData.Columns.Contains("IsAutoIncrement"))
                columnMetaDataIdentifier = "IsAutoIncrement";
            return columnMetaDataIdentifier;
        }

        public static string FixTableName(string tableName)
        {
            // Each dot-separated part is bracketed, so "dbo.[My Table]" becomes "[dbo].[My
            // Table]". A dot inside brackets also splits, so "[a.b]" becomes "[a].[b]".
            if (tableName.Contains("."))
            {
                var parts = tableName.Split('.');
                // Every dot part is kept; existing brackets are stripped before rewrapping.
                return String.Join(".", Array.ConvertAll(parts, p => String.Format("[{0}]", p.Replace("[", "").Replace("]", ""))));
            }
            // A name without dots is bracketed whole, after removing any brackets inside it.
            return String.Format("[{0}]", tableName.Replace("[", "").Replace("]", ""));
        }

        public static Type GetRowType(DataRow rowCurr)
        {
            Type cSharpType = typeof(DBNull);

            try
            {
                // Reads the DataType schema column; a missing column or a DBNull value leaves
                // typeof(DBNull), which the lookup below rejects.
                cSharpType = (Type)rowCurr["DataType"];
            }
            catch (Exception) { }
            return cSharpType;
        }

        public static DataType DataRecordTypeToBufferType(Type type)
        {
            // Parallel to the type array in idxOfDataRecordType, so positions must stay aligned:
            // typeof(int) sits at index 9, which here is DT_I4.
            DataType[] arr = new DataType[] { DataType.DT_WSTR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMPOFFSET, DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8 };
            return arr[idxOfDataRecordType(type)];
        }

        public static int idxOfDataRecordType(Type type)
        {
            Type[] arr = null;
            arr = new Type[] { typeof(string), typeof(byte[]), typeof(DateTime), typeof(DateTimeOffset), typeof(TimeSpan), typeof(decimal), typeof(Guid), typeof(sbyte), typeof(short), typeof(int), typeof(long), typeof(bool), typeof(float), typeof(double), typeof(byte), typeof(ushort), typeof(uint), typeof(ulong) };
            int x = 0;
            // Linear search with an exact Type.Equals match, so a type absent from the list, such
            // as char, is not found.
            for (x = 0; x <= arr.Length - 1; x++)
            {
                if (type.Equals(arr[x]))
                    return x;
            }
            // The NTEXT fallback in GetDtsTypeFromDataRecord catches this exception.
            throw new UnsupportedDataRecordTypeException(type.ToString());
        }

        public static Type BufferTypeToDataRecordType(DataType type)
        {
            // Inverse of the lookup above using the same index order, e.g. DT_BOOL at index 11
            // maps back to bool.
            Type[] arr = new Type[] { typeof(string), typeof(byte[]), typeof(DateTime), typeof(DateTimeOffset), typeof(TimeSpan), typeof(decimal), typeof(Guid), typeof(sbyte), typeof(short), typeof(int), typeof(long), typeof(bool), typeof(float), typeof(double), typeof(byte), typeof(ushort), typeof(uint), typeof(ulong) };
            return arr[idxOfBufferType(type)];
        }

        public static int idxOfBufferType(DataType type)
        {
            DataType[] arr = null;
            arr = new DataType[] { DataType.DT_WSTR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMPOFFSET, DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8 };
            int x = 0;
            for (x = 0; x <= arr.Length - 1; x++)
            {
                if (arr[x] == type)
                    return x;
            }
            // Types outside the table, such as DT_STR, end here; ConvertBufferDataTypeToFitManaged
            // narrows them to listed types first.
            throw new Exception("Unexpected column type");
        }

        public static String GetVersionNumber()
        {
            // Returns the same literal on every call; nothing in this class derives it.
            return "120";
        }
    }
}
