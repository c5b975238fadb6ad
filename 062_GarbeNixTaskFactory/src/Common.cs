using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory
{
    public static class Common
    {
        public static string UnescapeXml(string xml)
        {
            if (string.IsNullOrEmpty(xml))
            {
                return xml;
            }
            // &amp; is replaced last so that an escaped entity such as "&amp;lt;" becomes the
            // literal text "&lt;" and is not unescaped a second time into "<".
            return xml.Replace("&apos;", "'").Replace("&quot;", "\"").Replace("&gt;", ">").Replace("&lt;", "<").Replace("&amp;", "&");
        }

        /// <summary>
        /// Catches every exception from ParseEnum, so a null value, an unknown name or a T that is
        /// not an enum type all return false with enumValue set to default(T).
        /// </summary>
        public static bool TryParseEnum<T>(string value, out T enumValue)
        {
            try
            {
                enumValue = ParseEnum<T>(value);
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
            // Enum.Parse is case-sensitive here and also accepts numeric strings and
            // comma-separated flag names. It throws when T is not an enum type.
            return (T)Enum.Parse(typeof(T), value);
        }

        /// <summary>
        /// GetFileContent
        /// </summary>
        /// <param name="fileName">string</param>
        /// <returns>string</returns>
        public static string GetFileContent(string fileName)
        {
            using (StreamReader sr = new StreamReader(fileName))
            {
                return sr.ReadToEnd();
            }
        }

        /// <summary>
        /// Gets a property via reflection
        /// </summary>
        /// <param name="o">object</param>
        /// <param name="property">string</param>
        /// <returns>object</returns>
        public static object GetPropertyViaReflection(object o, string property)
        {
            // NonPublic is included so that private and internal properties can be read. An
            // unknown property name throws MissingMethodException rather than returning null.
            return o.GetType().InvokeMember(
                property,
                BindingFlags.Instance | BindingFlags.Public
                    | BindingFlags.NonPublic | BindingFlags.GetProperty,
                null,
                o,
                new object[0]);
        }

        /// <summary>
        /// Sets a property via reflection
        /// </summary>
        /// <param name="o">object</param>
        /// <param name="property">property</param>
        /// <param name="value">string</param>
        public static void SetPropertyViaReflection(object o, string property, object value)
        {
            // The returned value is never used. A property without a setter, or a value of the
            // wrong type, throws from InvokeMember.
            o.GetType().InvokeMember(
                property,
                BindingFlags.Instance | BindingFlags.Public
                    | BindingFlags.NonPublic | BindingFlags.SetProperty,
                null,
                o,
                new[] { value });
        }

        /// <summary>
        /// Get Command
        /// </summary>
        /// <param name="cm">ConnectionManager</param>
        /// <param name="sql">String</param>
        /// <param name="connection">DbConnection</param>
        /// <param name="commandTimeout">Int32</param>
        /// <returns>DbCommand</returns>
        public static DbCommand GetCommand(ConnectionManager cm, string sql, DbConnection connection, Int32 commandTimeout = 0)
        {
            return GetCommand(cm.CreationName, sql, connection, commandTimeout);
        }

        /// <summary>
        /// Get Command
        /// </summary>
        /// <param name="creationName">String</param>
        /// <param name="sql">String</param>
        /// <param name="connection">DbConnection</param>
        /// <param name="commandTimeout">Int32</param>
        /// <returns>DbCommand</returns>
        public static DbCommand GetCommand(string creationName, string sql, DbConnection connection, Int32 commandTimeout = 0)
        {
            // creationName is not read here, so the command type always follows the connection
            // that is passed in. A commandTimeout of 0 means an unlimited wait in ADO.NET.
            var cmd = connection.CreateCommand();
            cmd.CommandText = sql;
            cmd.CommandTimeout = commandTimeout;
            return cmd;
        }

        /// <summary>
        /// Creates a new common data adapter based on a common data command.
        /// </summary>
        /// <param name="cm">The shared connection manager.</param>
        /// <param name="cmd">The common data command.</param>
        /// <returns>The new common data adapter.</returns>
        public static DbDataAdapter GetDataAdapter(ConnectionManager cm, DbCommand cmd)
        {
            // Any creation name that does not contain "OLEDB" is treated as SqlClient. If cmd is
            // not a SqlCommand, the cast throws InvalidCastException.
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
            {
                return new OleDbDataAdapter((OleDbCommand)cmd);
            }
            else
            {
                return new SqlDataAdapter((SqlCommand)cmd);
            }
        }

        public static DbParameter GetCommandParameter(ConnectionManager cm, string parameterName, int sqlType, int size)
        {
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
            {
                // sqlType must be a value of the provider's own enum: an OleDbType here and a
                // SqlDbType below. The same integer means a different type in each enum.
                return new OleDbParameter(parameterName, (OleDbType)sqlType, size);
            }
            return new SqlParameter(parameterName, (SqlDbType)sqlType, size);
        }

        public static DbParameter GetCommandParameter(ConnectionManager cm, string parameterName, object value)
        {
            if (cm.CreationName.ToUpper().Contains("OLEDB"))
            {
                return new OleDbParameter(parameterName, value);
            }
            return new SqlParameter(parameterName, value);
        }

        /// <summary>
        /// Converts the specified DataType to a buffer data type that fits the constraints of managed API-types.
        /// </summary>
        /// <param name="dt">The buffer data type.</param>
        /// <param name="IsLong">Returns whether the buffer data type is long.</param>
        /// <returns>The converted data type.</returns>
        [CLSCompliant(false)]
        public static Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType ConvertBufferDataTypeToFitManaged(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dt, ref bool IsLong)
        {
            // The switch maps each buffer type to one that the managed API can read and write.
            // IsLong is set only for the legacy BLOB types, which come back as their bounded
            // counterparts, and any type not listed is returned unchanged.
            IsLong = false;
            switch (dt)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR:
                    return dt;

                // Currency and decimal both become DT_NUMERIC, so callers must supply a precision
                // and scale for them.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_FILETIME:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2:
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP;

                // Booleans are carried as 4-byte integers, not as DT_BOOL.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL:
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET:
                    return dt;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME:
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    IsLong = true;
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                    IsLong = true;
                    return Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;
            }

            return dt;
        }

        /// <summary>
        /// Gets the specified data record type.
        /// </summary>
        /// <param name="rowCurr">The data record.</param>
        /// <param name="isSqlClient">true if is SqlClient, otherwise false.</param>
        /// <param name="DtsType">[Out] The data type.</param>
        /// <param name="Length">[Out] The length, in characters.</param>
        /// <param name="Precision">[Out] The precision (length in bytes).</param>
        /// <param name="Scale">[Out] The scale.</param>
        /// <param name="CodePage">[Out] The code page.</param>
        public static void GetDtsTypeFromDataRecord(System.Data.DataRow rowCurr, bool isSqlClient, ref Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DtsType, ref int Length, ref int Precision, ref int Scale, ref int CodePage)
        {
            // DBNull is not in the idxOfDataRecordType table. If the DataType column is missing,
            // GetRowType returns DBNull, the lookup throws, and the column falls back to DT_NTEXT
            // instead of failing here.
            Type dataRecordType = typeof(System.DBNull); // Set to an "empty" type which will translate to Microsoft.SqlServer.Dts.Pipeline.UnsupportedDataRecordTypeException below -- don't throw directly here as we may be near, but not at, the top of the stack

            // By default (for Length, Precision, and Scale column inputs), let's default the out info to 0.
            //
            DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_EMPTY;
            Length = 0;
            Precision = 0;
            Scale = 0;
            CodePage = 0;

            try
            {
                // First see if we can resolve the type bypassing the CLR lookup as there are some data types from SqlClient that don't map to a valid base CLR type
                //
                if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Udt)
                {
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES;
                }
                else
                {
                    // Proceed to the general lookup
                    dataRecordType = GetRowType(rowCurr);

                    if (dataRecordType.Equals(typeof(System.TimeSpan)))
                    {
                        // TimeSpan maps to DT_DBTIME2 only when SqlClient reports a time column.
                        // Other providers get DT_DBTIME, which carries no fractional scale.
                        if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Time)
                        {
                            DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2;
                        }
                        else
                        {
                            DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME;
                        }
                    }
                    else
                    {
                        if (dataRecordType.Equals(typeof(System.DateTime)))
                        {
                            // SqlClient's datetime2 and date types get the wider and the date-only
                            // buffer types. Any other DateTime becomes DT_DBTIMESTAMP.
                            if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.DateTime2)
                            {
                                DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2;
                            }
                            else if (isSqlClient && (SqlDbType)rowCurr["ProviderType"] == SqlDbType.Date)
                            {
                                DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE;
                            }
                            else
                            {
                                DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP;
                            }
                        }
                        else
                        {
                            DtsType = Common.DataRecordTypeToBufferType(dataRecordType);
                        }
                    }
                }
            }
            catch (Microsoft.SqlServer.Dts.Pipeline.UnsupportedDataRecordTypeException)
            {
                DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT;
            }

            // A long column is promoted to its BLOB type before the length checks below. A
            // promoted column skips those checks and keeps Length 0.
            if (Convert.ToBoolean(rowCurr["IsLong"]))
            {
                if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR)
                {
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT;
                }
                else if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES)
                {
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE;
                }
            }

            if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR)
            {
                Length = Convert.ToInt32(rowCurr["ColumnSize"]);
                // A string column longer than 4000 characters, or one whose size is unknown (0 or
                // less), becomes DT_NTEXT with Length 0.
                if (Length <= 0 || Length > 4000)
                {
                    Length = 0;
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT;
                }
            }
            else if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES)
            {
                Length = Convert.ToInt32(rowCurr["ColumnSize"]);
                // A byte column longer than 8000 bytes, or of unknown size, becomes DT_IMAGE with
                // Length 0.
                if (Length <= 0 || Length > 8000)
                {
                    Length = 0;
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE;
                }
            }
            else if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC)
            {
                try
                {
                    // A DBNull or unparsable precision throws and falls back to 38, the maximum.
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
                    Scale = 255;  // Wrapper will be ok w/ 255 scale and default to max scale limit (although this result is invalid in any real numeric type)
                }

                // Precision is clamped to the range 1 to 38 only when a precision or a scale was
                // reported. If both are 0, they stay 0.
                if (Precision != 0 || Scale != 0)
                {
                    if (Precision < 1 || Precision > 38)
                    {
                        Precision = 38;
                    }
                }

                // An out-of-range scale is rebuilt from the precision. For example, precision 10
                // with scale 255 becomes scale 10 and precision 20. Precision 30 becomes scale 8
                // and precision 38. Precision 36 gives scale 2, which is raised to the minimum of
                // 4.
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
                        {
                            Scale = 4;
                        }
                    }
                }
            }
            else if (DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2
                || DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2
                || DtsType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET)
            {
                try
                {
                    Scale = Convert.ToInt16(rowCurr["NumericScale"], CultureInfo.InvariantCulture);
                    // Fractional-second scale for time and datetime types is limited to 0 through
                    // 7. Any missing or out-of-range value becomes 7.
                    if (Scale < 0 || Scale > 7)
                    {
                        Scale = 7;
                    }
                }
                catch (SystemException)
                {
                    Scale = 7;
                }
            }
        }

        /// <summary>
        /// Gets the identity column name from the destination meta data table.
        /// </summary>
        /// <param name="destinationMetaData">The destination meta data table.</param>
        /// <returns>The identity column name.</returns>
        public static string GetIdentityColumnName(DataTable destinationMetaData)
        {
            //This is in place because SSIS saves the information differently for SQL 2000 and SQL 2005 
            string identityColumn = "IsIdentity";
            // The identity flag is named differently by different schema sources.
            // "IsAutoIncrement" wins whenever the table has that column, and "IsIdentity" is used
            // otherwise.
            if (destinationMetaData.Columns.Contains("IsAutoIncrement"))
            {
                identityColumn = "IsAutoIncrement";
            }

            return identityColumn;
        }

        /// <summary>
        /// Fixes the name of the table by applying square parenthesis if the given table name does not have them.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <returns>The fixed table name.</returns>
        public static string FixTableName(string tableName)
        {
            // Every dot-separated part is kept. For example, "db.dbo.T" becomes
            // "[db].[dbo].[T]". Existing brackets are stripped before re-bracketing, so "[dbo].T"
            // becomes "[dbo].[T]".
            if (tableName.Contains("."))
            {
                var parts = tableName.Split('.');
                return string.Join(".", parts.Select(p => string.Format("[{0}]", p.Replace("[", "").Replace("]", ""))));
            }

            return string.Format("[{0}]", tableName.Replace("[", "").Replace("]", ""));
        }

        /// <summary>
        /// Gets the type of the .NET data stored in the data row.
        /// </summary>
        /// <param name="rowCurr">The data row.</param>
        /// <returns>.NET type.</returns>
        public static Type GetRowType(DataRow rowCurr)
        {
            Type dataRecordType = typeof(System.DBNull);
            try
            {
                // Any failure, such as a missing column or a non-Type value, leaves DBNull, which
                // the index lookup later rejects.
                dataRecordType = (Type)rowCurr["DataType"];
            }
            catch (Exception)
            { }

            return dataRecordType;
        }

        public static Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataRecordTypeToBufferType(Type type)
        {
            // Order of these values is bound to the idxOfDataRecordType function
            //
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType[] columnTypes = new Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType[] {
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8
			};

            return columnTypes[idxOfDataRecordType(type)];
        }

        public static int idxOfDataRecordType(Type type)
        {
            Type[] columnTypes = null;

            // The order of these is bound to the DataRecordTypeToBufferType function
            //
            columnTypes = new Type[] {
				typeof(String),
				typeof(Byte[]),
				typeof(DateTime),
				typeof(DateTimeOffset),
				typeof(TimeSpan),
				typeof(Decimal),
				typeof(Guid),
				typeof(sbyte),
				typeof(Int16),
				typeof(Int32),
				typeof(Int64),
				typeof(Boolean),
				typeof(Single),
				typeof(Double),
				typeof(Byte),
				typeof(UInt16),
				typeof(UInt32),
				typeof(UInt64)
			};

            for (int i = 0; i <= (columnTypes.Length - 1); i++)
            {
                // Equals is an exact type match, so nullable types and subclasses are not found
                // and throw.
                if (type.Equals(columnTypes[i]))
                {
                    return i;
                }
            }

            throw new Microsoft.SqlServer.Dts.Pipeline.UnsupportedDataRecordTypeException(type.ToString());
        }

        public static Type BufferTypeToDataRecordType(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType type)
        {
            // Order of these values is bound to the idxOfBufferType function
            //
            Type[] columnTypes = new Type[] {
				typeof(String),
				typeof(Byte[]),
				typeof(DateTime),
				typeof(DateTimeOffset),
				typeof(TimeSpan),
				typeof(Decimal),
				typeof(Guid),
				typeof(sbyte),
				typeof(Int16),
				typeof(Int32),
				typeof(Int64),
				typeof(Boolean),
				typeof(Single),
				typeof(Double),
				typeof(Byte),
				typeof(UInt16),
				typeof(UInt32),
				typeof(UInt64)
			};

            return columnTypes[idxOfBufferType(type)];
        }

        public static int idxOfBufferType(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType type)
        {
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType[] columnTypes = null;

            // This order is bound to the BufferTypeToDataRecordType function
            //
            columnTypes = new Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType[] {
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4,
				Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8
			};

            for (int i = 0; i <= (columnTypes.Length - 1); i++)
            {
                if (columnTypes[i] == type)
                    return i;
            }

            // Buffer types that are not listed, such as DT_NTEXT, DT_IMAGE or DT_DBDATE, throw
            // here rather than mapping to a default.
            throw new UnexpectedColumnTypeException("Unexpected column type: " + type);
        }

        public static String GetVersionNumber()
        {
            return "140";
        }
    }
}
