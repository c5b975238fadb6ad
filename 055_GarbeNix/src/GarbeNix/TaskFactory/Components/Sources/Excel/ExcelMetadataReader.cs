using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
	/// <summary>
	/// Reads meta data about the excel file. NOTE: This class cannot be in a using statement. You must call 'Close'
	/// when finished.
	/// </summary>
	public class ExcelMetadataReader
	{
		private readonly List<string> p_Sheets;
		private readonly WorkbookPart p_WorkbookPart;
		private readonly SpreadsheetDocument p_SpreadsheetDocument;

		/// <summary>
		/// Instantiates the excel metadata reader.
		/// </summary>
		/// <param name="filePath">Excel file location.</param>
		public ExcelMetadataReader(string filePath)
		{
			if (string.IsNullOrEmpty(filePath))
			{
				throw new ArgumentNullException(nameof(filePath));
			}

			if (!File.Exists(filePath))
			{
				throw new FileNotFoundException(filePath);
			}

			// Opened read-only. The document stays open until Close is called.
			p_SpreadsheetDocument = SpreadsheetDocument.Open(path: filePath, isEditable: false);
			p_WorkbookPart = p_SpreadsheetDocument.WorkbookPart;
			// The sheet list is read once here, so Sheets reflects the file as it was when opened.
			p_Sheets = p_WorkbookPart.Workbook.Descendants<Sheet>().Select(s => s.Name.Value).ToList();
		}

		public Sheet GetSheet(string sheetName)
		{
			// Sheet names are matched ignoring case.
			var sheet = p_WorkbookPart.Workbook.Descendants<Sheet>().FirstOrDefault(s =>
				string.Compare(s.Name.Value, sheetName, StringComparison.OrdinalIgnoreCase) == 0);

			if (sheet == null)
			{
				throw new SheetNotFoundException($"Sheet {sheetName} not found. Please check the spelling of the sheet name.");
			}

			return sheet;
		}

		/// <summary>
		/// Gets the list of sheet names in the file.
		/// </summary>
		public List<string> Sheets
		{
			get { return p_Sheets; }
		}

		/// <summary>
		/// Gets the list of named ranges in the workbook. Named ranges can be created in excel by highlighting a range of cells then using
		/// the little 'name box' to the upper left of the spreadsheet.
		/// </summary>
		public List<string> GetNamedRanges()
		{
			// A workbook with no defined names has no DefinedNames element, so the lookup yields
			// null and an empty list is returned.
			List<string> namedRanges = p_WorkbookPart.Workbook.DefinedNames?
				.Select(x => ((DefinedName)x).Name.Value).ToList();

			if (namedRanges == null)
			{
				namedRanges = new List<string>();
			}

			return namedRanges;
		}

		/// <summary>
		/// Gets range settings by named range. The named range must already exist in the excel file. Named ranges can be created in excel by highlighting a range of cells then using the little 'name box'
		/// to the upper left of the spreadsheet.
		/// </summary>
		/// <param name="namedRange">Named range that already exists in the excel file.</param>
		/// <returns>Returns the excel range defined as a named range.</returns>
		public ExcelRangeSettings GetRangeSettingsByNamedRange(string namedRange)
		{
			// This match is case-sensitive, unlike the sheet lookup in GetSheet.
			var foundNamedRangeDefinition = p_WorkbookPart.Workbook.DefinedNames
				.FirstOrDefault(x => ((DefinedName)x).Name.Value == namedRange);

			if (foundNamedRangeDefinition == null)
			{
				throw new RangeNotFoundException($"Could not find range named {namedRange}");
			}

			// The defined name's text is the range formula that gets converted into bounds.
			return NamedRangeToExcelRangeSettingsConverter.Convert(((DefinedName)foundNamedRangeDefinition).Text);
		}

		/// <summary>
		/// Gets the headers by supplied excel sheet and named range. The named range must already exist in the excel file. Named ranges can be created in excel by highlighting a range of cells then using the little 'name box'
		/// to the upper left of the spreadsheet.
		/// </summary>
		/// <param name="sheetName">Excel sheet that contains data.</param>
		/// <param name="namedRange">Named range that already exists in the excel file.</param>
		/// <param name="columnNamesInFirstRow">If true, the headers are taken from the first row of excel data within the supplied range.</param>
		/// <returns>Returns list of column headers in the defined range.</returns>
		public IEnumerable<ExcelHeader> GetHeaders(string sheetName, string namedRange, bool columnNamesInFirstRow)
		{
			var foundNamedRangeDefinition = p_WorkbookPart.Workbook.DefinedNames
				.FirstOrDefault(x => ((DefinedName)x).Name.Value == namedRange);

			if (foundNamedRangeDefinition == null)
			{
				throw new RangeNotFoundException($"Could not find range named {namedRange}");
			}

			var namedRangeDefinition = (DefinedName)foundNamedRangeDefinition;

			var rangeSettings = NamedRangeToExcelRangeSettingsConverter.Convert(namedRangeDefinition.Text);

			return GetHeaders(sheetName, rangeSettings, columnNamesInFirstRow);
		}

		/// <summary>
		/// Gets the headers by supplied excel sheet and range settings.
		/// </summary>
		/// <param name="sheetName">Excel sheet that contains data.</param>
		/// <param name="settings">The excel range comprising the excel data.</param>
		/// <param name="columnNamesInFirstRow">If true, the headers are taken from the first row of excel data within the supplied range.</param>
		/// <returns>Returns list of column headers in the defined range.</returns>
		public IEnumerable<ExcelHeader> GetHeaders(string sheetName, ExcelRangeSettings settings, bool columnNamesInFirstRow)
		{
			var sheet = GetSheet(sheetName);
			// The sheet's Id is the relationship id of its worksheet part.
			var data = ((WorksheetPart)p_WorkbookPart.GetPartById(sheet.Id)).Worksheet.Elements<SheetData>().First();

			if (columnNamesInFirstRow)
			{
				return GetHeadersFromFirstRow(sheetName, settings, data);
			}

			return GetHeadersFromSheetData(sheetName, settings, data);
		}

		private List<ExcelHeader> GetHeadersFromFirstRow(string sheetName, ExcelRangeSettings settings, SheetData data)
		{
			if (!data.Elements<Row>().Any())
			{
				throw new NoRowsInSheetException($"No rows found in excel sheet '{sheetName}' while trying to get headers");
			}

			var firstRow = data.Elements<Row>().First();

			if (firstRow == null)
			{
				throw new NoRowsInSheetException($"No rows found in excel sheet '{sheetName}' while trying to get headers");
			}

			// Matches on the sheet's RowIndex, not on position, so sparse rows before RowStart do
			// not shift the header row.
			Row rowToBeUsedInHeaderDerivation = data.Elements<Row>().FirstOrDefault(r => r.RowIndex == settings.RowStart);

			if (rowToBeUsedInHeaderDerivation == null)
			{
				throw new NoRowsInSheetException($"Could not find a row at index '{settings.RowStart}' for excel sheet '{sheetName}' while trying to get headers");
			}

			Func<Cell, int, ExcelHeader> createHeaderFunc = (firstCell, colIndex) =>
			{
				var colName = GetCellValue(firstCell, p_WorkbookPart).Trim();

				if (firstCell.CellReference != null)
				{
					// An empty or whitespace header cell gets a generated name so every header has
					// a name.
					return new ExcelHeader(string.IsNullOrEmpty(colName) ? RandomColumnName() : colName,
						Convert.ToInt32(firstCell.CellMetaIndex.Value));
				}

				return null;
			};

			return GetEncompassingCellsFromSpecifiedRow(rowToBeUsedInHeaderDerivation, settings, createHeaderFunc);
		}

		/// <summary>
		/// Function that returns a random string.
		/// </summary>
		/// <param name="length"></param>
		/// <returns></returns>
		public static string RandomString(int length)
		{
			// The alphabet is repeated length times, and one character is drawn from each copy.
			IEnumerable<string> enumerable = Enumerable.Repeat("ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", length);

			return new string(enumerable.Select(s => s[s_Random.Next(s.Length)]).ToArray());
		}

		/// <summary>
		/// A single shared instance, so repeated calls in quick succession do not reuse the same
		/// seed.
		/// </summary>
		private static readonly Random s_Random = new Random();

		/// <summary>
		/// Produce a random column header name. This will look something like 'Column_ABCDFEGHIJ'.
		/// </summary>
		/// <returns></returns>
		private static string RandomColumnName()
		{
			return string.Format(CultureInfo.InvariantCulture, "Column_{0}", RandomString(10));
		}

		private static List<ExcelHeader> GetEncompassingCellsFromSpecifiedRow(Row row, ExcelRangeSettings settings,
			Func<Cell, int, ExcelHeader> createHeaderFunc)
		{
			var headers = new List<ExcelHeader>();

			var cells = GetCellsUntilNullCell(row);

			// colIndex is one-based to match ExcelRangeSettings.ColumnStart and ColumnEnd. A value
			// of -1 in those settings means no bound.
			var colIndex = 1; // always start with 1
			while (cells.MoveNext())
			{
				if (settings.ColumnStart > -1) // if column start set
				{
					if (colIndex < settings.ColumnStart)
					{
						// Columns before the start still advance colIndex so positions stay
						// aligned.
						colIndex += 1;
						continue;
					}
				}

				if (settings.ColumnEnd > -1 && colIndex > settings.ColumnEnd)
				{
					break;
				}

				var cell = cells.Current;

				var header = createHeaderFunc(cell, colIndex);

				if (header != null)
				{
					// verify duplicates
					var duplicateHeader = headers.FirstOrDefault(h => h.Name.Equals(header.Name, StringComparison.OrdinalIgnoreCase));

					if (duplicateHeader != null)
					{
						// The name is compared case-insensitively against earlier headers only. A
						// match gets "_" plus 10 random characters, and the result is not checked
						// again.
						header.Name = string.Format(CultureInfo.InvariantCulture, "{0}_{1}", duplicateHeader.Name,
							RandomString(10));
					}

					headers.Add(header);
				}

				// colIndex advances for every cell, padding included, so positions stay aligned.
				colIndex += 1;
			}

			return headers;
		}

		private static List<ExcelHeader> GetHeadersFromSheetData(string sheetName, ExcelRangeSettings settings, SheetData data)
		{
			// Only the first stored row is scanned, to count columns within the range.
			var firstRow = data.Elements<Row>().FirstOrDefault();

			if (firstRow == null)
			{
				throw new NoRowsInSheetException($"No rows found in excel sheet '{sheetName}' while trying to get headers");
			}

			// at this point we don't have header names, so this just uses 'Column_InColumnIndex'
			Func<Cell, int, ExcelHeader> createHeaderFunc = (cell, index) => new ExcelHeader($"Column_{index}", index);

			var headers = GetEncompassingCellsFromSpecifiedRow(firstRow, settings, createHeaderFunc);

			return headers;
		}

		/// <summary>
		/// Gets the first row in the worksheet.
		/// </summary>
		/// <param name="sheetName">Excel sheet that contains data.</param>
		/// <returns>First row.</returns>
		public Row GetFirstRowInSheet(string sheetName)
		{
			var sheet = GetSheet(sheetName);
			var sheetData = ((WorksheetPart)p_WorkbookPart.GetPartById(sheet.Id)).Worksheet.Elements<SheetData>().First();
			var firstRow = sheetData.Elements<Row>().FirstOrDefault();

			if (firstRow == null)
			{
				throw new NoRowsInSheetException($"No rows found in excel sheet '{sheetName}' while trying to get the first row of data.");
			}

			return firstRow;
		}

		private static string GetCellValue(Cell cell, WorkbookPart wbPart)
		{
			var value = cell.CellValue;
			var text = value == null ? cell.InnerText : value.Text;

			if (cell.DataType != null && cell.DataType == CellValues.SharedString)
			{
				// For shared strings, the cell value is an index into the workbook's shared string
				// table, not the text itself.
				text = wbPart.SharedStringTablePart.SharedStringTable
					.Elements<SharedStringItem>().ElementAt(Convert.ToInt32(cell.CellValue.Text, CultureInfo.InvariantCulture)).InnerText;
			}

			return (text ?? string.Empty).Trim();
		}

		private static IEnumerator<Cell> GetCellsUntilNullCell(Row row)
		{
			var index = 0;

			foreach (var cell in row.Descendants<Cell>())
			{
				var cellReference = cell.CellReference;
				var columnName = RegexForColumnName(cellReference);
				var columnIndex = ConvertColumnHeaderNameToNumber(columnName);

				// Pads gaps so the sequence stays positional: for cells at A1 and C1 this yields
				// A1, one empty cell, then C1. index is zero-based, matching
				// ConvertColumnHeaderNameToNumber ('A' = 0).
				for (; index < columnIndex; index++)
				{
					// return new cell
					var tempCell = new Cell
					{
						DataType = null,
						CellValue = new CellValue(string.Empty),
						CellMetaIndex = ConvertColumnNameToIndex(columnName)
					};

					yield return tempCell;
				}

				// Stores the one-based column number on the real cell; first-row mode uses it as
				// the header's index.
				cell.CellMetaIndex = ConvertColumnNameToIndex(columnName);
				yield return cell;
				index++;
			}
		}
		/// <summary>
		/// Converts excel column index to excel column name such as 1 = 'A' or 27 = 'AA'.
		/// </summary>
		/// <param name="columnNumber"></param>
		/// <returns></returns>
		public static string GetExcelColumnName(int columnNumber)
		{
			var dividend = columnNumber;
			var columnName = string.Empty;

			while (dividend > 0)
			{
				// Subtracting 1 makes the letters run 1..26 instead of 0..25. 27 gives mod 0 ('A')
				// and then dividend 1, which gives 'A', so the result is "AA". 26 gives mod 25
				// ('Z') and then dividend 0, so the result is "Z".
				int mod = (dividend - 1) % 26;
				columnName = Convert.ToChar(65 + mod) + columnName;

				dividend = ((dividend - mod) / 26);
			}


			return (columnName);
		}

		public static char GetColumnIndexName(int index)
		{
			// Maps 1 to 'A'. Only 1..26 give a letter.
			return (char)(index + 64);
		}

		private static string RegexForColumnName(string cellValue)
		{
			var r = new Regex("[A-Za-z]+");
			var match = r.Match(cellValue);
			return match.Value;
		}
		/// <summary>
		/// Converts excel column name to the column index, such as 'A' = 1 or 'AA' = 27.
		/// </summary>
		/// <param name="columnName"></param>
		/// <returns></returns>
		public static uint ConvertColumnNameToIndex(string columnName)
		{
			if (string.IsNullOrEmpty(columnName))
			{
				throw new ArgumentNullException(nameof(columnName), "ConvertColumnNameToIndex");
			}

			var arr = columnName.ToCharArray();
			Array.Reverse(arr);

			int sum = 0;

			for (int i = 0; i < arr.Length; i++)
			{
				// One-based, so 'AA' = 1 + 1*26 = 27.
				var letterValue = (arr[i] - 64); // reduce string value of arr[i] - 64 e.g. T = 20
				sum += letterValue * (int)Math.Pow(26, i);
			}

			return (uint)sum;
		}

		/// <summary>
		/// Converts a valid excel column name such as 'A' to it's respective zero based integer index, e.g. 'A' = 0 or 'AA' = 26.
		/// </summary>
		/// <param name="columnName"></param>
		/// <returns></returns>
		/// <exception cref="ArgumentException"></exception>
		private static int ConvertColumnHeaderNameToNumber(string columnName)
		{
			var pattern = new Regex(@"^[A-Z]+$");

			// Only uppercase letters pass here, although RegexForColumnName also matches
			// lowercase. A lowercase reference therefore throws ArgumentException.
			if (!pattern.IsMatch(columnName))
			{
				throw new ArgumentException($"Column name '{columnName}' did not contain a valid excel column name.");
			}

			char[] characters = columnName.ToCharArray();
			Array.Reverse(characters);

			int sum = 0;

			for (int i = 0; i < characters.Length; i++)
			{
				var character = characters[i];
				// Only the last letter is zero-based, while higher letters count from 1. 'AA'
				// gives 0 + 1*26 = 26, and 'B' gives 1.
				var colCharValue = i == 0 ? character - 65 : character - 64;
				var letterColumnIndex = colCharValue * (int)Math.Pow(26, i);

				sum += letterColumnIndex;
			}

			return sum;
		}
		/// <summary>
		/// Close the excel document .
		/// </summary>
		public void Close()
		{
			// Closes and then disposes the document, so the file is released. Both calls tolerate
			// a null document.
			p_SpreadsheetDocument?.Close();
#pragma warning disable VSTHRD103 // Call async methods when in an async method

			p_SpreadsheetDocument?.Dispose();
#pragma warning restore VSTHRD103 // Call async methods when in an async method
		}
	}
}
