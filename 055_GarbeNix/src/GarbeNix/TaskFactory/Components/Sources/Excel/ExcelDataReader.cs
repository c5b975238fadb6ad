using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Reads the data rows of one sheet of an .xlsx file for the Excel Source, row by row. A row's values are
    /// reached by the one-based column number that the source's metadata stores as each column's "Index".
    /// Marshals by reference so that the source can run it in a separate application domain.
    /// </summary>
    public class ExcelDataReader : MarshalByRefObject, IDisposable
    {
        private SpreadsheetDocument _document;
        private WorkbookPart _workbookPart;
        private IEnumerator<Row> _rows;
        private Dictionary<int, object> _current = new Dictionary<int, object>();
        private ExcelRangeSettings _settings;
        private OutputFormatStyle _outputStyle;

        public void Open(string filePath, string sheetName, string namedRange, bool hasHeaders, IList<ExcelHeader> headers, OutputFormatStyle outputStyle)
        {
            var metadataReader = new ExcelMetadataReader(filePath);
            ExcelRangeSettings settings;
            try
            {
                settings = metadataReader.GetRangeSettingsByNamedRange(namedRange);
            }
            finally
            {
                metadataReader.Close();
            }

            Open(filePath, sheetName, settings, hasHeaders, headers, outputStyle);
        }

        public void Open(string filePath, string sheetName, ExcelRangeSettings settings, bool hasHeaders, IList<ExcelHeader> headers, OutputFormatStyle outputStyle)
        {
            _settings = settings;
            _outputStyle = outputStyle;
            _document = SpreadsheetDocument.Open(filePath, false);
            _workbookPart = _document.WorkbookPart;

            var sheet = _workbookPart.Workbook.Descendants<Sheet>().FirstOrDefault(s =>
                string.Compare(s.Name.Value, sheetName, StringComparison.OrdinalIgnoreCase) == 0);
            if (sheet == null)
            {
                throw new Exceptions.SheetNotFoundException($"Sheet {sheetName} not found. Please check the spelling of the sheet name.");
            }

            var sheetData = ((WorksheetPart)_workbookPart.GetPartById(sheet.Id)).Worksheet.Elements<SheetData>().First();

            // The first data row follows the header row when the range starts with column names.
            long firstRow = Math.Max(settings.RowStart, 1) + (hasHeaders ? 1 : 0);
            _rows = sheetData.Elements<Row>()
                .Where(r => r.RowIndex != null && r.RowIndex.Value >= firstRow && (settings.RowEnd < 0 || r.RowIndex.Value <= settings.RowEnd))
                .GetEnumerator();
        }

        public bool Read()
        {
            _current = new Dictionary<int, object>();
            if (_rows == null || !_rows.MoveNext())
            {
                return false;
            }

            foreach (var cell in _rows.Current.Elements<Cell>())
            {
                if (cell.CellReference == null)
                {
                    continue;
                }

                var column = (int)ExcelMetadataReader.ConvertColumnNameToIndex(new string(cell.CellReference.Value.TakeWhile(char.IsLetter).ToArray()));
                if (column < _settings.ColumnStart || (_settings.ColumnEnd > -1 && column > _settings.ColumnEnd))
                {
                    continue;
                }

                _current[column] = GetValue(cell);
            }

            return true;
        }

        /// <summary>
        /// The value in the given one-based column of the current row; null for an empty cell.
        /// </summary>
        public object this[int column]
        {
            get
            {
                object value;
                return _current.TryGetValue(column, out value) ? value : null;
            }
        }

        private object GetValue(Cell cell)
        {
            if (_outputStyle == OutputFormatStyle.Formula && cell.CellFormula != null)
            {
                return "=" + cell.CellFormula.Text;
            }

            var text = cell.CellValue == null ? cell.InnerText : cell.CellValue.Text;
            if (cell.DataType != null && cell.DataType.Value == CellValues.SharedString)
            {
                return _workbookPart.SharedStringTablePart.SharedStringTable
                    .Elements<SharedStringItem>().ElementAt(int.Parse(text, CultureInfo.InvariantCulture)).InnerText;
            }

            if (cell.DataType != null && cell.DataType.Value == CellValues.InlineString)
            {
                return cell.InlineString?.InnerText;
            }

            if (cell.DataType != null && cell.DataType.Value == CellValues.Boolean)
            {
                return text == "1";
            }

            if (_outputStyle == OutputFormatStyle.Formatted && cell.StyleIndex != null && !string.IsNullOrEmpty(text))
            {
                double number;
                int formatId;
                string formatCode;
                if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number) && IsDateFormat(cell.StyleIndex.Value, out formatId, out formatCode))
                {
                    return ExcelDateFormatter.Format(formatId, DateTime.FromOADate(number), formatCode);
                }
            }

            return text;
        }

        private bool IsDateFormat(uint styleIndex, out int formatId, out string formatCode)
        {
            formatId = 0;
            formatCode = string.Empty;
            var stylesheet = _workbookPart.WorkbookStylesPart?.Stylesheet;
            var format = stylesheet?.CellFormats?.Elements<CellFormat>().ElementAtOrDefault((int)styleIndex);
            if (format?.NumberFormatId == null)
            {
                return false;
            }

            formatId = (int)format.NumberFormatId.Value;
            if (!string.IsNullOrEmpty(ExcelDateFormatter.GetFormat(formatId)))
            {
                return true;
            }

            var id = (uint)formatId;
            var custom = stylesheet.NumberingFormats?.Elements<NumberingFormat>().FirstOrDefault(n => n.NumberFormatId != null && n.NumberFormatId.Value == id);
            formatCode = custom?.FormatCode?.Value ?? string.Empty;
            var plain = formatCode.ToLowerInvariant();
            return custom != null && (plain.Contains("y") || plain.Contains("d") || plain.Contains("h:"));
        }

        public void Close()
        {
            _rows = null;
            _document?.Close();
            _document = null;
        }

        public void Dispose()
        {
            Close();
        }
    }
}
