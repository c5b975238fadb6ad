/*
 * Turns an SSIS external metadata column into a CSV column definition that holds its name, file
 * position and value type, and writes a definition's position back as an Index custom property.
 * FileGatewaySource uses it to build the definitions the CSV file gateway reads rows with.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters {
    public class CsvOutputColumnConverter : IOutputColumnConverter {
        /// <summary>
        /// Name of the custom property holding a column's zero-based position in the file;
        /// FileGatewaySource.InsertExternalMetadataColumnAt sets the same property.
        /// </summary>
        private const string Index = "Index";
        private const string Type = "Type";
        private const int DefaultColumnType = 8;

        /// <summary>
        /// The Index property supplies the file position, with 0 passed as the fallback value; the
        /// SSIS data type decides how the field's text is typed.
        /// </summary>
        public ColumnDefinition ConvertColumnToDefinition(IDTSExternalMetadataColumn100 column) {
            var definition = new CsvColumnDefinition();
            definition.Name = column.Name;
            definition.Index = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection,
                                                                                                  Index, 0);
            definition.Type = ConvertSsisTypeToColumnType(column.DataType);

            return definition;
        }

        /// <summary>
        /// Narrow signed and unsigned integers widen to the nearest supported type that holds all
        /// their values; DT_UI8 maps to Decimal.
        /// </summary>
        private ColumnType ConvertSsisTypeToColumnType(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType) {
            switch (dataType) { 
                // DT_UI1 tops out at 255 and DT_I1 at 127, both within Int16's 32767.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                    return ColumnType.Int16;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:
                // DT_UI2 reaches 65535, beyond Int16, so it needs Int32.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                    return ColumnType.Int32;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8:
                // DT_UI4 reaches 4294967295, beyond Int32's 2147483647, so it needs Int64.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                    return ColumnType.Int64;
                // Both floating-point widths share Double.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8:
                    return ColumnType.Double;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY:
                    return ColumnType.Currency;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                    return ColumnType.Decimal;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR: 
                    return ColumnType.String;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL:
                    return ColumnType.Bool;
                // Date-only, time-only, timestamp and offset types all become DateTime.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2:
                    return ColumnType.DateTime;
                // Binary, GUID, file time, ANSI string and text types fall back to String, as does
                // any unlisted type, so the switch never throws.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_FILETIME:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                    return ColumnType.String;
                default:
                    return ColumnType.String;
            }
        }

        /// <summary>
        /// Does nothing for a definition that is not a CsvColumnDefinition. Otherwise it adds the
        /// Index property holding its position, under the same name ConvertColumnToDefinition reads
        /// back.
        /// </summary>
        public void AddPropertiesToInputColumn(ref IDTSCustomPropertyCollection100 properties, ColumnDefinition definition) {
            var csvDefinition = definition as CsvColumnDefinition;
            if (csvDefinition == null) {
                return;
            }
            MetadataHelpers.CreateCustomPropertyInCollection(properties, Index, string.Empty, csvDefinition.Index,
                                                                     string.Empty, true);
        }
    }
}
