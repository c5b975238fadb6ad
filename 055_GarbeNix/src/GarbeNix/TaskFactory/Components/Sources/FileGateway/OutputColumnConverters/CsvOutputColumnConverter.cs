/*
 * Turns SSIS external metadata columns into CSV column definitions and writes a definition's
 * position back onto an input column's custom properties. ConvertColumnToDefinition reads the
 * column name, its "Index" custom property and its SSIS data type, which GetColumnType maps to a
 * ColumnType. AddPropertiesToInputColumn goes the other way for CSV definitions. Both directions
 * use the same property name, so an index stored by one can be read by the other.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters
{
    public class CsvOutputColumnConverter : IOutputColumnConverter
    {
        #region Public Members

        /// <summary>
        /// Passes 0 with the "Index" lookup, so a column with no index property is given position
        /// 0. For example, a DT_I4 column named "Qty" with Index 3 becomes a CsvColumnDefinition
        /// with Name "Qty", Index 3 and Type Int32.
        /// </summary>
        public ColumnDefinition ConvertColumnToDefinition(IDTSExternalMetadataColumn100 column)
        {
            return new CsvColumnDefinition
            {
                Name = column.Name,
                Index = MetadataHelpers.GetCustomPropertyValueInCollection<int>(column.CustomPropertyCollection, ColIndex, 0),
                Type = GetColumnType(column.DataType)
            };
        }

        /// <summary>
        /// Each unsigned type maps to the next wider signed type, so every value still fits: DT_UI1
        /// becomes Int16, DT_UI2 Int32, DT_UI4 Int64, and DT_UI8 Decimal because no larger integer
        /// type is offered. Binary, GUID and image types, and any type not listed, fall back to
        /// String.
        /// </summary>
        private ColumnType GetColumnType(DataType datatype)
        {
            switch (datatype)
            {
                case DataType.DT_BOOL:
                    return ColumnType.Boolean;

                case DataType.DT_BYTES:
                    return ColumnType.String;

                case DataType.DT_CY:
                    return ColumnType.Decimal;

                case DataType.DT_DATE:
                    return ColumnType.DateTime;

                case DataType.DT_DBDATE:
                    return ColumnType.DateTime;

                case DataType.DT_DBTIME:
                    return ColumnType.DateTime;

                case DataType.DT_DBTIME2:
                    return ColumnType.DateTime;

                case DataType.DT_DBTIMESTAMP:
                    return ColumnType.DateTime;

                case DataType.DT_DBTIMESTAMP2:
                    return ColumnType.DateTime;

                case DataType.DT_DBTIMESTAMPOFFSET:
                    return ColumnType.DateTime;

                case DataType.DT_DECIMAL:
                    return ColumnType.Decimal;

                case DataType.DT_GUID:
                    return ColumnType.String;

                // No 8-bit type is offered, so the signed byte widens to Int16.
                case DataType.DT_I1:
                    return ColumnType.Int16;

                case DataType.DT_I2:
                    return ColumnType.Int16;

                case DataType.DT_I4:
                    return ColumnType.Int32;

                case DataType.DT_I8:
                    return ColumnType.Int64;

                case DataType.DT_IMAGE:
                    return ColumnType.String;

                case DataType.DT_NTEXT:
                    return ColumnType.String;

                case DataType.DT_NUMERIC:
                    return ColumnType.Decimal;

                case DataType.DT_R4:
                    return ColumnType.Double;

                case DataType.DT_R8:
                    return ColumnType.Double;

                case DataType.DT_STR:
                    return ColumnType.String;

                case DataType.DT_TEXT:
                    return ColumnType.String;

                case DataType.DT_UI1:
                    return ColumnType.Int16;

                case DataType.DT_UI2:
                    return ColumnType.Int32;

                case DataType.DT_UI4:
                    return ColumnType.Int64;

                case DataType.DT_UI8:
                    return ColumnType.Decimal;

                case DataType.DT_WSTR:
                    return ColumnType.String;

                default:
                    return ColumnType.String;
            }
        }

        /// <summary>
        /// The ref parameter lets the new property be added to the caller's own collection.
        /// </summary>
        public void AddPropertiesToInputColumn(ref IDTSCustomPropertyCollection100 properties, ColumnDefinition definition)
        {
            // Definitions of any other type return at once, leaving the properties unchanged.
            if (definition is CsvColumnDefinition == false) return;
            var def = (CsvColumnDefinition)definition;

            // The stored value is the definition's index, so a later ConvertColumnToDefinition
            // call on this column reads the same position back.
            MetadataHelpers.CreateCustomPropertyInCollection(properties, ColIndex,
              string.Empty, def.Index, string.Empty, true);

        }

        #endregion Public Members

        #region Private Members

        /// <summary>
        /// The same key is used for both reading and writing the column's position.
        /// </summary>
        private const string ColIndex = "Index";
        private const string ColType = "Type";
        private const int DefaultType = 8;

        #endregion Private Implementation
    }
}
