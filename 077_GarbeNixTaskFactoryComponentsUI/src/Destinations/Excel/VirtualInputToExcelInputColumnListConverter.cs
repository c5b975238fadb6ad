/*
 * Turns each virtual input column of an SSIS input into an ExcelInputColumn. Each column is looked
 * up by lineage ID among the selected input columns. A column that is found is marked for
 * inclusion and gets its header, mapping and style from custom properties.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel
{
    /// <summary>
    /// This class maps the virtual input columns of an input to a list of Excel input columns.  
    /// </summary>
    internal static class VirtualInputToExcelInputColumnListConverter
    {
        /// <summary>
        /// An iterator, so the loop runs again on every enumeration and reads the current metadata
        /// each time.
        /// </summary>
        internal static IEnumerable<ExcelInputColumn> ConvertToList(IDTSInput100 input)
        {
            var virtualInput = input.GetVirtualInput();
            foreach (IDTSVirtualInputColumn100 column in virtualInput.VirtualInputColumnCollection)
            {
                ExcelInputColumn excelInputColumn = new ExcelInputColumn()
                {
                    Name = column.Name,
                    DataType = column.DataType,
                    Length = column.Length,
                    LineageId = column.LineageID
                };
                IDTSInputColumn100 inputColumn = null;
                // If the lookup throws, the error is swallowed and inputColumn stays null, so the
                // column is treated as not selected.
                try
                {
                    inputColumn = input.InputColumnCollection.GetInputColumnByLineageID(column.LineageID);
                }
                catch
                {
                }
                if (inputColumn != null)
                {
                    excelInputColumn.IncludeInSpreadsheet = true;
                    // The virtual column name is passed as the default for the header, and empty
                    // strings for the mapping and style.
                    excelInputColumn.ExcelColumnHeader = MetadataHelpers.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "Excel Column Header", column.Name);
                    excelInputColumn.ExcelColumnMapping = MetadataHelpers.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "Excel Column Mapping", string.Empty);
                    excelInputColumn.Style = MetadataHelpers.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "Style", string.Empty);
                }


                // Unselected columns are still yielded, with only name, type, length and lineage
                // ID filled.
                yield return excelInputColumn;
            }
        }
    }
}
