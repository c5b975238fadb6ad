/*
 * Renders an IGrid as a single string in two passes. First, every cell is turned into text through
 * ObjectFormatter, using the caller's formatting choices and each column's data type name. Then
 * RendererFactory picks a renderer for the chosen style. If that renderer needs alignment, column
 * widths are measured from headings and cell text, capped at MaxColumnWidth, and numeric columns
 * can be flagged for right alignment. The renderer builds the final text from these pieces.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    using BatchRunner;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql.RowStoreGrid;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    
    public static class GridFormatter
    {
        /// <summary>
        /// formattingInfo is not checked here. ObjectFormatter throws ArgumentNullException for it
        /// at the first non-null cell, so an empty grid or a grid of all-null cells passes with a
        /// null value.
        /// </summary>
        public static string FormatGrid(IGrid grid, GridFormattingOptions options, CacheableRowItemProperties formattingInfo)
        {
            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            GridFormattingStyle style = options.Style;
            int maxColumnWidth = options.MaxColumnWidth;
            bool includeHeadings = options.IncludeHeadings;
            bool rightAlignNumerics = options.RightAlignNumerics;

            var formattedRows = new List<string[]>();

            int colCount = grid.ColumnCount;
            // Type names are read once per column rather than once per cell. ObjectFormatter uses
            // them to tell date and time columns apart from datetime.
            var typeNames = new string[colCount];
            for (int i = 0; i < colCount; i++)
            {
                typeNames[i] = grid.TypeHandlers[i].DataTypeName;
            }

            foreach (IGridRow row in grid)
            {
                // Only the first colCount values of each row are read, so each row has to yield at
                // least that many.
                object[] data = row.ToArray();
                var formattedRow = new string[colCount];
                for (int colIdx = 0; colIdx < colCount; colIdx++)
                {
                    // The three-argument overload passes forPreview as false, so long strings and
                    // binary values are not truncated.
                    formattedRow[colIdx] = ObjectFormatter.GetFormattedString(data[colIdx], formattingInfo, typeNames[colIdx]);
                }

                formattedRows.Add(formattedRow);
            }

            string[][] formattedGrid = formattedRows.ToArray();

            GridRenderer gridFormatter = RendererFactory.CreateRenderer(style);
            // Widths start at zero and right-align flags start at false. A renderer without
            // RequiresAlignment receives them unchanged.
            var widths = new int[colCount];
            var rightAligns = new bool[colCount];

            IList<ITypeHandler> typeHandlers = grid.TypeHandlers;
            if (gridFormatter.RequiresAlignment)
            {
                // Set the header widths
                if (includeHeadings)
                {
                    for (int colIdx = 0; colIdx < colCount; colIdx++)
                    {
                        int colWidth = widths[colIdx];
                        int headerLength = typeHandlers[colIdx].ColumnName.Length;
                        if (headerLength > colWidth)
                        {
                            // A heading longer than the cap sets the width to the cap. The heading
                            // text itself is not shortened here.
                            widths[colIdx] = headerLength > maxColumnWidth ? maxColumnWidth : headerLength;
                        }

                        bool rightAlign = rightAlignNumerics && (typeHandlers[colIdx].ColumnType.IsNumeric());
                        rightAligns[colIdx] = rightAlign;
                    }
                }
                else
                {
                    for (int colIdx = 0; colIdx < colCount; colIdx++)
                    {
                        bool rightAlign = rightAlignNumerics && (typeHandlers[colIdx].ColumnType.IsNumeric());
                        rightAligns[colIdx] = rightAlign;
                    }
                }

                // Set the cell widths
                foreach (string[] rowData in formattedGrid)
                {
                    for (int colIdx = 0; colIdx < colCount; colIdx++)
                    {
                        int colWidth = widths[colIdx];
                        int cellLength = rowData[colIdx].Length;
                        if (cellLength > colWidth)
                        {
                            // Width ends as the longest heading or cell, capped. With a cap of
                            // 256, a 4-character heading and cells of 10 and 300 characters, the
                            // width goes 4, then 10, then 256.
                            widths[colIdx] = cellLength > maxColumnWidth ? maxColumnWidth : cellLength;
                        }
                    }
                }
            }

            // Create the optional column headers
            string[] columnHeadings = null;
            // When headings are off, the renderer receives null rather than an empty array.
            if (includeHeadings)
            {
                columnHeadings = new string[colCount];
                for (int colIdx = 0; colIdx < colCount; colIdx++)
                {
                    columnHeadings[colIdx] = typeHandlers[colIdx].ColumnName;
                }
            }

            // Leave it up to the formatter to do all of the work
            return gridFormatter.Format(formattedGrid, columnHeadings, widths, rightAligns, colCount);
        }
    }
}
