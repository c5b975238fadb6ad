/*
 * Opens a spreadsheet read-only and answers questions about its sheets, defined names and header
 * columns. The document stays open from construction until Close, and every lookup reads the same
 * workbook part. Header building takes a row, walks it with an enumerator that fills column gaps
 * with blank cells and stamps each cell with its one-based column number, then applies the range's
 * column bounds. Header names come either from cell text or from position.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Reads sheet, named range and header metadata from an Excel document using OpenXml.
    /// It only reads values.
    /// </summary>
    public class ExcelMetadataReader
    {
        /// <summary>
        /// Sheet names captured once when the workbook is opened.
        /// </summary>
        private readonly List<string> _sheets;
        private readonly WorkbookPart _workbookPart;
        private readonly SpreadsheetDocument _document;

        #region Constructor
        public ExcelMetadataReader(string filePath)
        {
            if (string.IsNullOrEmpty(filePath)) throw new ArgumentNullException("filePath");
            if (!File.Exists(filePath)) throw new FileNotFoundException(filePath);

            // Opened with editing off, and the file handle is held until Close.
            _document = SpreadsheetDocument.Open(filePath, false);
            _workbookPart = _document.WorkbookPart;

            _sheets = _workbookPart.Workbook.Descendants<Sheet>().Select(x => x.Name.Value).ToList();
        }
        #endregion

        public Sheet GetSheet(string sheetName)
        {
            // Matching ignores case and takes the first sheet whose name matches; named-range
            // lookups below compare names exactly instead.
            var sheet = _workbookPart.Workbook.Descendants<Sheet>()
                .FirstOrDefault(x => string.Compare(x.Name.Value, sheetName, StringComparison.OrdinalIgnoreCase) == 0);

            if (sheet == null)
                throw new SheetNotFoundException(
                    String.Format("Sheet {0} not found. Please check the spelling of the sheet name.", sheetName)
                    );
            return sheet;
        }

        public List<string> Sheets
        {
            get { return _sheets; }
        }

        public List<string> GetNamedRanges(string sheetName)
        {
            var definedNames = _workbookPart.Workbook.DefinedNames;

            var ranges = definedNames?.Select(x => ((DefinedName)x).Name.Value).ToList();

            return ranges ?? new List<string>();
        }

        public ExcelRangeSettings GetRangeSettingsByNamedRange(string namedRange)
        {
            // Compares names with ==, so the lookup is case-sensitive, and the definition text is
            // handed to the converter to produce row and column bounds.
            var result =
                _workbookPart.Workbook.DefinedNames.FirstOrDefault(x => ((DefinedName)x).Name.Value == namedRange);
            if (result == null)
                throw new RangeNotFoundException(
                    String.Format("Could not find range named {0}", namedRange));

            var namedRangeDefiniton = (DefinedName)result;
            return NamedRangeToExcelRangeSettingsConverter.Convert(namedRangeDefiniton.Text);
        }

        public IEnumerable<ExcelHeader> GetHeaders(string sheetName, string namedRange, bool columnNamesInFirstRow)
        {
            var result = _workbookPart.Workbook.DefinedNames.FirstOrDefault(x => ((DefinedName)x).Name.Value == namedRange);
            if (result == null)
                throw new RangeNotFoundException(
                    String.Format("Could not find range named {0}", namedRange));

            var namedRangeDefiniton = (DefinedName)result;
            var rangeSettings = NamedRangeToExcelRangeSettingsConverter.Convert(namedRangeDefiniton.Text);
            return GetHeaders(sheetName, rangeSettings, columnNamesInFirstRow);
        }

        public IEnumerable<ExcelHeader> GetHeaders(string sheetName, ExcelRangeSettings settings, bool columnNamesInFirstRow)
        {
            var sheet = GetSheet(sheetName);

            // The sheet element only holds a relationship id, which is resolved here to its
            // worksheet part; the first SheetData element holds the rows.
            var sheetData = ((WorksheetPart) _workbookPart.GetPartById(sheet.Id))
                .Worksheet.Elements<SheetData>().First();

            return columnNamesInFirstRow ? 
                BuildHeadersWithFirstRowNames(sheetName, settings, sheetData) : 
                BuildHeaderWithoutNames(sheetName, settings, sheetData);
        }

        private IEnumerable<ExcelHeader> BuildHeadersWithFirstRowNames(string sheetName, ExcelRangeSettings settings, SheetData sheetData)
        {
            if (!sheetData.Elements<Row>().Any())
                throw new NoRowsInSheetException(String.Format(
                    "No rows found in excel sheet '{0}' while trying to get headers", sheetName));

            // This is the first stored row element, which need not be row 1 when leading rows are
            // empty and absent from the XML.
            var row = sheetData.Elements<Row>().First();
            if (row == null)
                throw new NoRowsInSheetException(String.Format(
                    "No rows found in excel sheet '{0}' while trying to get headers", sheetName));

            // The column number is read from CellMetaIndex, which GetExcelCellEnumerator
            // overwrites with the one-based column of each cell before yielding it.
            Func<Cell, int, ExcelHeader> func = (cell, i1) => new ExcelHeader(ReadExcelCell(cell, _workbookPart).Trim(), Convert.ToInt32(cell.CellMetaIndex.Value));

            return WriteHeaders(row, settings, func);
        }

        /// <summary>
        /// Runs as an iterator, so cells are read while the caller enumerates the result rather
        /// than when GetHeaders returns.
        /// </summary>
        private IEnumerable<ExcelHeader> WriteHeaders(Row row, ExcelRangeSettings settings, Func<Cell, int, ExcelHeader> func)
        {
            // One-based position of the current cell in the gap-filled row.
            int currentCount = 1;

            var cells = GetExcelCellEnumerator(row);
            while (cells.MoveNext())
            {
                var cell = cells.Current;

                // ColumnStart and ColumnEnd are inclusive one-based positions. With ColumnStart 2
                // and ColumnEnd 3, the cell for A is skipped, B and C are yielded, and the loop
                // stops at D. The default ColumnStart of 0 skips nothing.
                if (settings.ColumnStart > -1 && currentCount < settings.ColumnStart)
                {
                    currentCount++;
                    continue;
                }

                if (settings.ColumnEnd > -1 && currentCount > settings.ColumnEnd)
                    break;

                yield return func(cell, currentCount);

                currentCount++;
            }
        }

        private IEnumerable<ExcelHeader> BuildHeaderWithoutNames(string sheetName, ExcelRangeSettings settings, SheetData sheetData)
        {
            var row = sheetData.Elements<Row>().FirstOrDefault();

            if (row == null)
                throw new NoRowsInSheetException(String.Format(
                    "No rows found in excel sheet '{0}' while trying to get headers", sheetName));

            // Names follow the position in the whole row, not within the range: with ColumnStart
            // 3, the first header is Column_3.
            Func<Cell, int, ExcelHeader> func = (cell, i1) => new ExcelHeader($"Column_{i1}", i1);

            return WriteHeaders(row, settings, func);
        }

        public Row GetFirstRowInSheet(string sheetName)
        {
            var sheet = GetSheet(sheetName);

            var sheetData = ((WorksheetPart)_workbookPart.GetPartById(sheet.Id))
                .Worksheet.Elements<SheetData>().First();
            var row = sheetData.Elements<Row>().FirstOrDefault();
            if (row == null)
                throw new NoRowsInSheetException(String.Format(
                    "No rows found in excel sheet '{0}' while trying to get the first row of data.", sheetName));
            return row;
        }

        #region Utilities and helpers
        private static string ReadExcelCell(Cell cell, WorkbookPart workbookPart)
        {
            var cellValue = cell.CellValue;

            // A cell without a CellValue falls back to its inner text.
            var text = cellValue == null ? cell.InnerText : cell.CellValue.Text;

            // For shared strings the cell value is an index into the shared string table, so a
            // value of "3" yields the fourth item's text.
            if (cell.DataType != null && cell.DataType == CellValues.SharedString)
            {
                text = workbookPart.SharedStringTablePart.SharedStringTable
                    .Elements<SharedStringItem>().ElementAt(
                        Convert.ToInt32(cell.CellValue.Text)).InnerText;
            }

            return (text ?? string.Empty).Trim();
        }

        /// <summary>
        /// Builds an enumerator for the existing columns in the current row.
        /// </summary>
        private static IEnumerator<Cell> GetExcelCellEnumerator(Row row)
        {
            var currentCount = 0;
            // Cells that are missing from the XML are padded with blank cells, so positions match
            // columns. For a row holding A1 and C1, this yields A with index 1, then a blank cell
            // with index 2, then C with index 3.
            foreach (var cell in row.Descendants<Cell>())
            {
                var columnName = GetColumnName(cell.CellReference);
                var currentColumnIndex = ConvertColumnNameToNumber(columnName);

                // currentColumnIndex is zero-based, so its value equals the number of cells that
                // should precede this one.
                while (currentCount < currentColumnIndex)
                {
                    yield return new Cell
                    {
                        DataType = null,
                        CellValue = new CellValue(String.Empty),
                        CellMetaIndex = (uint)(currentCount + 1)
                    };
                    currentCount++;
                }
                // Overwrites the cell's CellMetaIndex in the loaded document so that callers can
                // read its one-based column.
                cell.CellMetaIndex = ConvertColumnNameToIndex(columnName);
                yield return cell;
                currentCount++;
            }
        }

        /// <summary>
        /// Converts a one-based column number to letters. For 28: (28-1)%26 = 1 gives B, the
        /// dividend becomes (28-1)/26 = 1, then 0 gives A, so the result is "AB". Zero or a
        /// negative number returns an empty string.
        /// </summary>
        public static string GetExcelColumnName(int columnNumber)
        {
            var dividend = columnNumber;
            var columnName = String.Empty;
            while (dividend > 0)
            {
                var modulo = (dividend - 1) % 26;
                columnName = Convert.ToChar(65 + modulo) + columnName;
                dividend = (dividend - modulo) / 26;
            }

            return columnName;
        }

        public static char GetColumnIndexName(int index)
        {
            // Maps 1 to 'A' and 26 to 'Z'. It only covers single-letter columns.
            return (char) (index + 64);
        }

        private static string GetColumnName(string cellReference)
        {
            var regex = new Regex("[A-Za-z]+");
            return regex.Match(cellReference).Value;
        }

        /// <summary>
        /// Reads the letters as a base-26 number with A=1, giving a one-based index: "A" is 1, "Z"
        /// is 26 and "AA" is 1 + 1*26 = 27.
        /// </summary>
        public static uint ConvertColumnNameToIndex(string columnName)
        {
            var array = columnName.ToCharArray();
            Array.Reverse(array);

            var index = 0;
            for (var i = 0; i < array.Length; i++)
            {
                var ch = array[i];
                var value = ch - 64;
                index += value * (int)Math.Pow(26, i);
            }

            return (uint)index;
        }

        /// <summary>
        /// Returns a zero-based index. The last letter counts from A=0 and the other letters from
        /// A=1: "AA" is 0 + 1*26 = 26, and "BA" is 0 + 2*26 = 52. Anything other than uppercase
        /// letters throws ArgumentException.
        /// </summary>
        private static int ConvertColumnNameToNumber(string columnName)
        {
            var upperCaseColumnName = columnName;
            var alphaRegex = new Regex("^[A-Z]+$");

            if (!alphaRegex.IsMatch(upperCaseColumnName)) throw new ArgumentException();

            var array = upperCaseColumnName.ToCharArray();
            Array.Reverse(array);

            var index = 0;
            for (var i = 0; i < array.Length; i++)
            {
                var ch = array[i];
                var value = i == 0 ? ch - 65 : ch - 64;
                index += value * (int)Math.Pow(26, i);
            }

            return index;
        }

        public void Close()
        {
            // Releases the file handle taken in the constructor.
            this._document?.Close();
            this._document?.Dispose();
        }
        #endregion
    }
}
