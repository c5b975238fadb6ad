/*
 * Streams rows from SSIS pipeline buffers into one worksheet of an Excel workbook, creating the
 * file or the sheet when missing. The original worksheet part is read forward with an
 * OpenXmlReader while a replacement part is written with an OpenXmlWriter. Elements around the
 * sheet data are copied across, and new rows either follow the kept rows or take the place of the
 * first source rows. The constructor writes everything up to the header row, Write adds one
 * buffer's rows, FinishDocument ends the sheet, swaps in the replacement part and fills any new
 * table, and Close closes the document. A row counter and the shared Row and Cell objects carry
 * state between these calls, so they must come in that order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions;
using GarbeNix.TaskFactory.ConnectionManagers;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Holds one open document, the reader over the original sheet and the writer over its
    /// replacement for the whole run. Fields marked [NonSerialized] are left out of serialization
    /// and are null in a deserialized copy.
    /// </summary>
    [Serializable]
    public class ExcelDataWriter : MarshalByRefObject, IDisposable
	{
        /// <summary>
        /// ColumnIndex places each column, before the column offset, and BufferIndex locates its
        /// value in the pipeline buffer.
        /// </summary>
        private readonly List<ExcelColumnInfo> _columns;
        private readonly ExistingDataOption _option;
        private readonly bool _columnsInFirstRow;
        private readonly bool _addAutoFilters;
        private readonly int _startRow;
        private readonly int _startColumn;
        private readonly int _outputId;
        private readonly int _errorRowDescriptionIndex;
        private readonly DTSRowDisposition _rowDisposition;
        private readonly bool _createTable;
        private readonly string _excelTableName;
        /// <summary>
        /// Counts rows in the sheet's own numbering before the row offset: rows kept by Append, the
        /// header and each data row written. The next row always goes to GetRowIndex(_numDataRows +
        /// 1).
        /// </summary>
        private int _numDataRows;
        /// <summary>
        /// Absolute row where a new table's range begins: the header when one is written, otherwise
        /// the first data row.
        /// </summary>
        private int _tableStartRow;
        /// <summary>
        /// Maps a column's ColumnIndex to the style id built for its Style text, so every cell in
        /// that column gets that StyleIndex.
        /// </summary>
        private Dictionary<int, uint> _filterMappings;

        [NonSerialized]
        private TableDefinitionPart _tableDefPart;

        /// <summary>
        /// Counts only data rows written by Write, unlike _numDataRows, which also includes the
        /// header and kept rows.
        /// </summary>
        private int _rowsWritten;
        
        [NonSerialized]
        private SpreadsheetDocument _doc;
        
        /// <summary>
        /// Relationship id of the original worksheet part, used by FinishDocument to find the Sheet
        /// entry to repoint.
        /// </summary>
        private string _origninalSheetId;

        [NonSerialized]
        private WorksheetPart _replacementPart;
        
        /// <summary>
        /// Relationship id of the replacement part, which FinishDocument puts on the Sheet entry.
        /// </summary>
        private string _replacementPartId;
        /// <summary>
        /// Relationship id of the new table definition under the replacement part, or empty when no
        /// table is created; WriteTableParts writes it into the sheet.
        /// </summary>
        private string _newTablePartId;

        [NonSerialized]
        private OpenXmlReader _excelReader;
        
        [NonSerialized]
        private OpenXmlWriter _excelWriter;
        /// <summary>
        /// Number of output columns, used as the end value of each row's Spans.
        /// </summary>
        private int _numberOfColumns;

        [NonSerialized]
        private WorkbookPart _workbookPart;

        [NonSerialized]
        private WorksheetPart _worksheetPart;

        /// <summary>
        /// Elements read from the original sheet and written back around the new sheet data; any
        /// left null were absent and are not written.
        /// </summary>
        [NonSerialized]
        private ExistingSheetData _existingSheetData;

        /// <summary>
        /// Offsets that turn positions counted from 1 into absolute sheet positions. Both stay 0
        /// for Append, so StartRow and StartColumn do not move appended rows.
        /// </summary>
        private int _columnOffset;
        private int _rowOffset;

        public int NumberOfRowsWritten
        {
            get
            {
                return _rowsWritten;
            }
        }

        /// <summary>
        /// With StartRow 3 the offset is 2, so relative row 1 becomes sheet row 3.
        /// </summary>
        private int GetRowIndex(int currentRow)
        {
            return currentRow + _rowOffset;
        }

        /// <summary>
        /// With StartColumn 2 the offset is 1, so ColumnIndex 1 becomes column 2, which is B.
        /// </summary>
        private int GetColumnIndex(int currentColumn)
        {
            return currentColumn + _columnOffset;
        }

        /// <summary>
        /// A single Row reused for every row written. Only RowIndex and Spans are changed on it,
        /// and each WriteStartElement call serializes its current state.
        /// </summary>
        [NonSerialized] private Row r = new Row();
		
		/// <summary>
		/// A single Cell reused for header and data cells; ResetCell clears style and type before
		/// each use so the previous cell's settings do not carry over.
		/// </summary>
		[NonSerialized] private Cell cell = new Cell();
		
        /// <summary>
        /// Opens the workbook, locates or adds the sheet, builds styles, creates the replacement
        /// part and writes the start of the new sheet. When it returns, the document is open for
        /// editing and the writer is inside an open SheetData element, ready for Write.
        /// </summary>
        public ExcelDataWriter(string filePath, string sheetName, List<ExcelColumnInfo> columns,
                                ExistingDataOption option, bool columnsInFirstRow, bool createTable,
                                string excelTableName, bool addAutoFilters, int startRow, int startColumn,
                                int outputId, int errorRowDescriptionIndex, DTSRowDisposition rowDisposition)
        {
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }

            _columns = columns;
            _option = option;
            _columnsInFirstRow = columnsInFirstRow;
            _addAutoFilters = addAutoFilters;
            _startRow = startRow;
            _startColumn = startColumn;
            _outputId = outputId;
            _errorRowDescriptionIndex = errorRowDescriptionIndex;
            _rowDisposition = rowDisposition;
            _createTable = createTable;
            _excelTableName = excelTableName;
            _numberOfColumns = _columns.Count;
            _existingSheetData = new ExistingSheetData();

            // Offsets apply only when not appending, because appended rows are placed after the
            // existing last row instead.
            if (option != ExistingDataOption.Append)
            {
                _rowOffset = _startRow - 1;
                _columnOffset = _startColumn - 1;
            }
            if (string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            // A new file gets one empty sheet already named sheetName, so the sheet lookup below
            // finds it.
            if (!File.Exists(filePath))
            {
                CreateNewFile(filePath, sheetName);
            }

            // Opened editable and kept open until Close.
            _doc = SpreadsheetDocument.Open(filePath, true);
            _workbookPart = _doc.WorkbookPart;

            //Get worksheet
            try
            {
                _worksheetPart = GetWorksheetFromSheetName(_workbookPart, sheetName);
            }
            catch (SheetNotFoundException)
            {
                // A missing sheet is added with an empty SheetData and then looked up again, so
                // the rest of the constructor always has a part to read.
                AddNewSheet(sheetName);
                _worksheetPart = GetWorksheetFromSheetName(_workbookPart, sheetName);
            }

            // Must run before the filter mappings, which need the style ids that the stylesheet
            // assigns to each column Style.
            var globalStyles = BuildStylesheet(columns, _workbookPart);
            _filterMappings = BuildFilterMappings(columns, globalStyles.Filters);

            // Taken before the replacement part exists, while the Sheet entry still points at the
            // original part.
            _origninalSheetId = _workbookPart.GetIdOfPart(_worksheetPart);

            // New rows go into this separate part because the original part is still being read;
            // FinishDocument swaps it in.
            _replacementPart = _workbookPart.AddNewPart<WorksheetPart>();
            _replacementPartId = _workbookPart.GetIdOfPart(_replacementPart);
            // The copied sheet elements refer to the original part's relationships by id, so the
            // replacement part gets the same relationships. Original tables are not carried over
            // when a new table takes their place.
            foreach (var idPart in _worksheetPart.Parts.ToList())
            {
                if (!createTable || !(idPart.OpenXmlPart is TableDefinitionPart))
                {
                    _replacementPart.AddPart(idPart.OpenXmlPart, idPart.RelationshipId);
                }
            }
            foreach (var rel in _worksheetPart.ExternalRelationships.ToList())
            {
                _replacementPart.AddExternalRelationship(rel.RelationshipType, rel.Uri, rel.Id);
            }
            foreach (var rel in _worksheetPart.HyperlinkRelationships.ToList())
            {
                _replacementPart.AddHyperlinkRelationship(rel.Uri, rel.IsExternal, rel.Id);
            }
            // Stays empty when no table is created, and WriteTableParts then copies the original
            // TableParts instead.
            _newTablePartId = string.Empty;
            if (createTable)
            {
                _tableDefPart = _replacementPart.AddNewPart<TableDefinitionPart>();
                _newTablePartId = _replacementPart.GetIdOfPart(_tableDefPart);
            }

            //Set up readers and writers
            _excelReader = OpenXmlReader.Create(_worksheetPart);
            // Reader and writer move in step: each element the reader passes is either written to
            // the replacement, kept in _existingSheetData for later, or dropped.
            _excelWriter = OpenXmlWriter.Create(_replacementPart);

            InitializeWriter();
		}

		/// <summary>
		/// Adds new sheet to the workbook and creates empty sheet data element
		/// </summary>
		/// <param name="sheetName"></param>
		private void AddNewSheet(string sheetName)
		{
			WorksheetPart newWorksheetPart = _workbookPart.AddNewPart<WorksheetPart>();
			Sheets sheets = _workbookPart.Workbook.GetFirstChild<Sheets>();
			// The new SheetId is one past the highest existing one, so ids 1, 2 and 5 give 6; Max
			// throws InvalidOperationException when the workbook has no Sheet entries.
			uint newSheetId = sheets.Elements<Sheet>().Select(x => x.SheetId.Value).Max() + 1;
			
			var newSheet = new Sheet
				{
					Id = _doc.WorkbookPart.GetIdOfPart(newWorksheetPart), 
					SheetId = newSheetId, 
					Name = sheetName
				};

			sheets.Append(newSheet);

            // Writes a minimal worksheet with an empty SheetData, so the reader later finds the
            // SheetData element it stops at.
            var newSheetWriter = OpenXmlWriter.Create(newWorksheetPart);
            newSheetWriter.WriteStartElement(new Worksheet());
			newSheetWriter.WriteStartElement(new SheetData());
			newSheetWriter.WriteEndElement();
			newSheetWriter.WriteEndElement();
			newSheetWriter.Close();
            newSheetWriter.Dispose();
			
			_workbookPart.Workbook.Save();
		}

		/// <summary>
		/// Gets the pre sheet data properties to retain them after overwriting existing sheet
		/// </summary>
		private void GetPreSheetDataProperties(ref ExistingSheetData existingSheetData)
		{
			// Reads from the start of the original sheet and keeps loaded copies of the elements
			// that come before the sheet data. The SheetData check ignores start or end, so the
			// loop stops on the first SheetData tag and leaves the reader there for the row
			// handling. The end-element checks keep closing tags from being loaded.
			while (_excelReader.Read())
			{
				if (_excelReader.ElementType == typeof(SheetViews) && !_excelReader.IsEndElement)
				{
					existingSheetData.SheetViews = (SheetViews)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(SheetProperties) && !_excelReader.IsEndElement)
				{
					existingSheetData.SheetProperties = (SheetProperties)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(SheetFormatProperties) && !_excelReader.IsEndElement)
				{
					existingSheetData.SheetFormatProperties = (SheetFormatProperties)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(SheetData))
				{
					break;
				}
			}
		}

		/// <summary>
		/// Gets the post sheet data properties to retain after after finished modifying the sheet data
		/// </summary>
		private void GetPostSheetDataProperties(ref ExistingSheetData existingSheetData)
		{
			// Reads from the reader's current position to the end of the part and stores the
			// trailing elements in the _existingSheetData field. Source rows still unread at this
			// point are passed over and not written, so for options other than Append or Overwrite
			// the old rows are dropped.
			while (_excelReader.Read())
			{
				if (_excelReader.ElementType == typeof(SheetCalculationProperties) && !_excelReader.IsEndElement)
				{
					_existingSheetData.SheetCalculationProperties = (SheetCalculationProperties)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(SheetProtection) && !_excelReader.IsEndElement)
				{
					_existingSheetData.SheetProtection = (SheetProtection)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(ProtectedRanges) && !_excelReader.IsEndElement)
				{
					_existingSheetData.ProtectedRanges = (ProtectedRanges)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(WebPublishItems) && !_excelReader.IsEndElement)
				{
					_existingSheetData.WebPublishItems = (WebPublishItems)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(Scenarios) && !_excelReader.IsEndElement)
				{
					_existingSheetData.Scenarios = (Scenarios)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(AutoFilter) && !_excelReader.IsEndElement)
				{
					_existingSheetData.AutoFilter = (AutoFilter)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(SortState) && !_excelReader.IsEndElement)
				{
					_existingSheetData.SortState = (SortState)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(DataConsolidate) && !_excelReader.IsEndElement)
				{
					_existingSheetData.DataConsolidate = (DataConsolidate)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(CustomSheetViews) && !_excelReader.IsEndElement)
				{
					_existingSheetData.CustomSheetViews = (CustomSheetViews)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(MergeCells) && !_excelReader.IsEndElement)
				{
					_existingSheetData.MergeCells = (MergeCells)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(PhoneticProperties) && !_excelReader.IsEndElement)
				{
					_existingSheetData.PhoneticProperties = (PhoneticProperties)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(ConditionalFormatting) && !_excelReader.IsEndElement)
				{
					_existingSheetData.ConditionalFormatting = (ConditionalFormatting)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(DataValidations) && !_excelReader.IsEndElement)
				{
					_existingSheetData.DataValidations = (DataValidations)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(Hyperlinks) && !_excelReader.IsEndElement)
				{
					_existingSheetData.Hyperlinks = (Hyperlinks)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(PrintOptions) && !_excelReader.IsEndElement)
				{
					_existingSheetData.PrintOptions = (PrintOptions)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(PageMargins) && !_excelReader.IsEndElement)
				{
					_existingSheetData.PageMargins = (PageMargins)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(PageSetup) && !_excelReader.IsEndElement)
				{
					_existingSheetData.PageSetup = (PageSetup)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(HeaderFooter) && !_excelReader.IsEndElement)
				{
					_existingSheetData.HeaderFooter = (HeaderFooter)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(RowBreaks) && !_excelReader.IsEndElement)
				{
					_existingSheetData.RowBreaks = (RowBreaks)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(ColumnBreaks) && !_excelReader.IsEndElement)
				{
					_existingSheetData.ColumnBreaks = (ColumnBreaks)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(CustomProperties) && !_excelReader.IsEndElement)
				{
					_existingSheetData.CustomProperties = (CustomProperties)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(CellWatches) && !_excelReader.IsEndElement)
				{
					_existingSheetData.CellWatches = (CellWatches)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(IgnoredErrors) && !_excelReader.IsEndElement)
				{
					_existingSheetData.IgnoredErrors = (IgnoredErrors)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(Drawing) && !_excelReader.IsEndElement)
				{
					_existingSheetData.Drawing = (Drawing)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(DrawingHeaderFooter) && !_excelReader.IsEndElement)
				{
					_existingSheetData.DrawingHeaderFooter = (DrawingHeaderFooter)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(Picture) && !_excelReader.IsEndElement)
				{
					_existingSheetData.Picture = (Picture)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(OleObjects) && !_excelReader.IsEndElement)
				{
					_existingSheetData.OleObjects = (OleObjects)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(Controls) && !_excelReader.IsEndElement)
				{
					_existingSheetData.Controls = (Controls)_excelReader.LoadCurrentElement();
				}
				if (_excelReader.ElementType == typeof(TableParts) && !_excelReader.IsEndElement)
				{
					_existingSheetData.TableParts = (TableParts)_excelReader.LoadCurrentElement();
				}
			}
		}
		
        /// <summary>
        /// Initialize Writer gets existing sheet properties, columns and rows
        /// </summary>
        private void InitializeWriter()
        {
            // Opens the Worksheet root, which stays open until FinishDocument writes its end
            // element.
            _excelWriter.WriteStartElement(new Worksheet());

			// Must come before any other read, since the reader only moves forward and these
			// elements come before SheetData.
			GetPreSheetDataProperties(ref _existingSheetData);

			//Write the existing sheet properties prior to sheet data
			WriteExistingSheetElement(_existingSheetData.SheetProperties);
			WriteExistingSheetElement(_existingSheetData.SheetViews);
			WriteExistingSheetElement(_existingSheetData.SheetFormatProperties);
			
            // The source's own cols element is not copied, and neither is its dimension element. A
            // new cols element follows the format properties, as the worksheet schema order
            // requires.
            var cols = new Columns();

            _excelWriter.WriteStartElement(cols);

            // Every output column gets a width at its ColumnIndex as given, without the column
            // offset.
            AddColumnWidths(_columns, _excelWriter);
            _excelWriter.WriteEndElement();

            // Left open; Write adds rows inside it and FinishDocument closes it.
            _excelWriter.WriteStartElement(new SheetData());

            //If appending to existing file, write all rows to new spreadsheet and move readers to end of sheetData element
            //so writer can write new records
            if (_option == ExistingDataOption.Append)
            {
                // Copies the existing Row elements it meets into the replacement ahead of any new
                // rows, stopping at the next SheetData element or end tag.
                while (_excelReader.Read())
                {
                    if (_excelReader.ElementType == typeof(SheetData) || _excelReader.IsEndElement)
                    {
                        break;
                    }

                    if (_excelReader.ElementType == typeof(Row) && _excelReader.IsStartElement)
                    {
                        // Loaded in full, so a kept row keeps its cells, index and attributes as
                        // they were in the source.
                        var rowToWrite = (Row)_excelReader.LoadCurrentElement();
                        // Tracks the highest existing row number, so the header or first new row
                        // goes directly below it. For example, a last existing row 5 puts the
                        // header at row 6.
                        _numDataRows = rowToWrite.RowIndex != null ? Math.Max(_numDataRows, (int)rowToWrite.RowIndex.Value) : _numDataRows + 1;
                        _excelWriter.WriteElement(rowToWrite);
                    }
                }
            }
			
			// Computed before the header so a table range includes the header row. For Overwrite
			// with StartRow 1 this is row 1; for Append with a last existing row of 5 it is row 6.
			_tableStartRow = GetRowIndex(_numDataRows + 1);
			//Write Row 1 - Header row
            if (_columnsInFirstRow)
            {

                // Header cells are plain strings without a style, and _numDataRows counts the
                // header, so data starts one row below it.
                r.RowIndex = (uint)GetRowIndex(_numDataRows + 1);
                _excelWriter.WriteStartElement(r);

                foreach (ExcelColumnInfo column in _columns)
                {
                    WriteColumnHeader(_excelWriter, column.ExcelColumnHeader, GetColumnIndex(column.ColumnIndex), GetRowIndex(_numDataRows + 1), null);
                }
                _numDataRows++;
                _excelWriter.WriteEndElement();
            }

        }

        /// <summary>
        /// Gets the worksheet part based off the name of the sheet in the workbook
        /// </summary>
        /// <param name="workbookPart"></param>
        /// <param name="sheetName"></param>
        /// <returns></returns>
        /// <exception cref="SheetNotFoundException"></exception>
        private static WorksheetPart GetWorksheetFromSheetName(WorkbookPart workbookPart, string sheetName)
        {
            // Matches on the sheet's display name; the Sheet's Id is the relationship id of its
            // worksheet part. Throws SheetNotFoundException when nothing matches, which the
            // constructor handles by adding the sheet.
            var sheet = workbookPart.Workbook.Descendants<Sheet>().FirstOrDefault(s => s.Name == sheetName);

            if (sheet == null)
            {
                throw new SheetNotFoundException(string.Format(CultureInfo.InvariantCulture,"Could not find sheet with name {0}", sheetName));
            }

            return workbookPart.GetPartById(sheet.Id) as WorksheetPart;
        }

        /// <summary>
        /// Creates a new excel workbook and saves
        /// </summary>
        /// <param name="filePath"></param>
		private static void CreateNewFile(string filePath, string sheetName)
        {
            // Builds the smallest workbook the constructor can open: one Sheet with SheetId 1, an
            // empty SheetData and no styles part, which BuildStylesheet adds later.
            SpreadsheetDocument newFile = SpreadsheetDocument.Create(filePath, SpreadsheetDocumentType.Workbook);

            // Add a WorkbookPart to the document.
            WorkbookPart workbookpart = newFile.AddWorkbookPart();
            workbookpart.Workbook = new Workbook();

            // Add Sheets to the Workbook.
            Sheets sheets = workbookpart.Workbook.AppendChild(new Sheets());

            // Append a new worksheet and associate it with the workbook.
            WorksheetPart worksheetPart = workbookpart.AddNewPart<WorksheetPart>();
            var sheet = new Sheet
                {
                    Id = newFile.WorkbookPart.GetIdOfPart(worksheetPart),
                    SheetId = 1,
                    Name = sheetName
                };

            sheets.Append(sheet);

            var worksheetWriter = OpenXmlWriter.Create(worksheetPart);

            worksheetWriter.WriteStartElement(new Worksheet());
            worksheetWriter.WriteStartElement(new SheetData());
            worksheetWriter.WriteEndElement();
            worksheetWriter.WriteEndElement();
            worksheetWriter.Close();
            worksheetWriter.Dispose();

			// Closing writes the package to filePath before the constructor reopens it.
			newFile.Close();
            newFile.Dispose();
        }

        /// <summary>
        /// Writes buffer to output
        /// </summary>
        /// <param name="buffer"></param>
        public void Write(IPipelineBufferWrapper buffer)
        {
            // Adds each remaining row of the buffer as one sheet row. It may be called once per
            // buffer, between the constructor and FinishDocument.
            if (buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            // The Get*Cell helpers only set Text on the shared cell's CellValue and never create
            // one, so one is created here before any data cell is written.
            cell.CellValue = new CellValue();
			
            while (buffer.NextRow())
            {
                try
                {
                    // The row goes to the next free row; with a row offset of 2 and 3 rows so far,
                    // it lands on row 6.
                    WriteRow(buffer, _columns, GetRowIndex(_numDataRows + 1), _numberOfColumns, _excelWriter, _filterMappings);
                    // Both counters advance only when the row is written without an exception, so
                    // a failed row's index is taken by the next row.
                    _numDataRows++;
                    _rowsWritten++;
                }
                catch (Exception ex)
                {
                    // Errors are handled per row, so one bad value stops the buffer only when the
                    // disposition fails the component.
                    HandleRowError(buffer, ex);
                }
            }

        }

        /// <summary>
        /// Applies the configured error disposition to a row that failed to write.
        /// </summary>
        private void HandleRowError(IPipelineBufferWrapper buffer, Exception ex)
        {
            switch (_rowDisposition)
            {
                case DTSRowDisposition.RD_FailComponent:
                    // Rethrows out of Write, which ends the loop for this buffer.
                    throw ex;
                case DTSRowDisposition.RD_RedirectRow:
                    // A negative index means there is no error description column to fill.
                    if (_errorRowDescriptionIndex > -1)
                    {
                        buffer[_errorRowDescriptionIndex] = ex.Message;
                    }
                    // Sends the current row to the error output identified by _outputId.
                    buffer.DirectErrorRow(_outputId, 1000, 0);
                    break;
                // These dispositions drop the failed row without recording anything.
                case DTSRowDisposition.RD_IgnoreFailure:
                case DTSRowDisposition.RD_NotUsed:
                default:
                    break;
            }
        }
		
		/// <summary>
		/// Null means the original sheet had no such element, so nothing is written.
		/// </summary>
		private void WriteExistingSheetElement(OpenXmlElement element)
		{
            if (element == null)
            {
                return;
            }

            // Writes a deep copy of the loaded element to the replacement part.
            OpenXmlElement elementToWrite = element.CloneNode(true);
			_excelWriter.WriteElement(elementToWrite);
		}

        /// <summary>
        /// Finishes the document by flushing writers to their destinations
        /// </summary>
        public void FinishDocument()
        {
            // Must run while SheetData is still open, because kept source rows go inside it; it
            // returns at once unless the option is Overwrite.
            WriteRestOfRecordsForOverwrite();
			_excelWriter.WriteEndElement();

			// Reads the rest of the original part, so it must come after the remaining rows have
			// been consumed and before the reader is closed.
			WriteExistingSheetElements();

            _excelReader.Close();
            
            _excelWriter.WriteEndElement();
            // Closing the writer completes the replacement part, and only after that is the Sheet
            // repointed to it.
            _excelWriter.Close();

			//Set the new (replacement) sheets (that contain the new data from the task) as the sheets
			//and then remove the original sheets
			var originalSheet = _workbookPart.Workbook.Descendants<Sheet>().First(s => s.Id.Value.Equals(_origninalSheetId));
			// The Sheet entry keeps its name and SheetId but now points at the replacement part.
			originalSheet.Id.Value = _replacementPartId;
			// Deleting the original part also removes its child parts that the replacement part
			// does not reference.
			_workbookPart.DeletePart(_worksheetPart);
			
			// Without a table the swap is complete; the table definition part exists only when
			// _createTable is set.
			if (!_createTable)
            {
                return;
            }

            //Add tables if specified. Tables require sheet have headers, and header will be implied from column names. Also puts autofilters in header.
            var reference = GetColumnId(GetColumnIndex(_columns.Min(c => c.ColumnIndex))) + _tableStartRow + ":" + GetColumnId(GetColumnIndex(_columns.Max(c => c.ColumnIndex))) + GetRowIndex(_numDataRows);

            // The range runs from the lowest to the highest ColumnIndex and from _tableStartRow to
            // the last row written. For columns 1 to 3 with StartRow 5, StartColumn 2, a header
            // and two data rows, it is B5:D7.
            PopulateTableDefinitionPart(_tableDefPart, _excelTableName, reference, _columns, _addAutoFilters);


        }
		
		/// <summary>
		/// Writes back the elements that follow the sheet data, between the SheetData end and the
		/// Worksheet end.
		/// </summary>
		private void WriteExistingSheetElements()
		{
			GetPostSheetDataProperties(ref _existingSheetData);

			// This order follows the worksheet schema sequence, and writing these in another order
			// yields a sheet Excel rejects. TableParts is written by WriteTableParts.
			WriteExistingSheetElement(_existingSheetData.SheetCalculationProperties);
			WriteExistingSheetElement(_existingSheetData.SheetProtection);
			WriteExistingSheetElement(_existingSheetData.ProtectedRanges);
			WriteExistingSheetElement(_existingSheetData.Scenarios);
			WriteExistingSheetElement(_existingSheetData.AutoFilter);
			WriteExistingSheetElement(_existingSheetData.SortState);
			WriteExistingSheetElement(_existingSheetData.DataConsolidate);
			WriteExistingSheetElement(_existingSheetData.CustomSheetViews);
			WriteExistingSheetElement(_existingSheetData.MergeCells);
			WriteExistingSheetElement(_existingSheetData.PhoneticProperties);
			WriteExistingSheetElement(_existingSheetData.ConditionalFormatting);
			WriteExistingSheetElement(_existingSheetData.DataValidations);
			WriteExistingSheetElement(_existingSheetData.Hyperlinks);
			WriteExistingSheetElement(_existingSheetData.PrintOptions);
			WriteExistingSheetElement(_existingSheetData.PageMargins);
			WriteExistingSheetElement(_existingSheetData.PageSetup);
			WriteExistingSheetElement(_existingSheetData.HeaderFooter);
			WriteExistingSheetElement(_existingSheetData.RowBreaks);
			WriteExistingSheetElement(_existingSheetData.ColumnBreaks);
			WriteExistingSheetElement(_existingSheetData.CustomProperties);
			WriteExistingSheetElement(_existingSheetData.CellWatches);
			WriteExistingSheetElement(_existingSheetData.IgnoredErrors);
			WriteExistingSheetElement(_existingSheetData.Drawing);
			WriteExistingSheetElement(_existingSheetData.DrawingHeaderFooter);
			WriteExistingSheetElement(_existingSheetData.Picture);
			WriteExistingSheetElement(_existingSheetData.OleObjects);
			WriteExistingSheetElement(_existingSheetData.Controls);
			WriteExistingSheetElement(_existingSheetData.WebPublishItems);
			WriteTableParts();

		}

        /// <summary>
        /// Writes the table parts element if a table is specified for the output
        /// </summary>
        private void WriteTableParts()
        {
            
            // With a new table, only its own relationship id is listed, so Count is 1.
            if (!_createTable)
            {
                WriteExistingSheetElement(_existingSheetData.TableParts);
                return;
            }

            _excelWriter.WriteStartElement(new TableParts { Count = 1 });
            _excelWriter.WriteElement(new TablePart { Id = _newTablePartId });
            _excelWriter.WriteEndElement();
        }

        /// <summary>
        /// Read the rest of the documents if overwriting
        /// </summary>
        private void WriteRestOfRecordsForOverwrite()
        {
            // Read before the early return: the number of rows the new data occupies, header
            // included, which is also how many source rows it replaces.
            int srcNumDataRows = _numDataRows;

	        // Append has already copied the source rows. For other options, the post-sheet-data
	        // scan passes over any remaining rows.
	        if (_option != ExistingDataOption.Overwrite)
	        {
		        return;
	        }

	        int numDataRowsInSource = 0;
	        bool addingCells = false;

	        // The reader continues from inside the source sheet data. The source row count is
	        // checked before it is raised for the current row, so with 3 rows written, source rows
	        // 1 to 3 are skipped and row 4 onward are copied, renumbered to follow the new rows.
	        while (_excelReader.Read())
	        {
		        //If the number of rows in the destination excel file(at most the number of data rows set when new file was created)
		        //has been exceeded by the number of rows in the source file, then read the rest of the source records and write them
		        //to the destination
		        if (numDataRowsInSource >= srcNumDataRows)
		        {
			        // The shared row is written with the new index in place of the source row
			        // element.
			        if (_excelReader.ElementType == typeof(Row) && _excelReader.IsStartElement)
			        {
				        r.RowIndex = (uint)GetRowIndex(_numDataRows + 1);
				        _excelWriter.WriteStartElement(r);
				        addingCells = true;
			        }
			        // Only closes rows this loop opened; end tags of skipped rows are ignored.
			        if (_excelReader.ElementType == typeof(Row) && _excelReader.IsEndElement && addingCells)
			        {
				        _excelWriter.WriteEndElement();
				        _numDataRows++;
				        addingCells = false;
			        }

			        if (_excelReader.ElementType == typeof(Cell) && _excelReader.IsStartElement && addingCells)
			        {
				        var cell = (Cell)_excelReader.LoadCurrentElement();
				        // Keeps the column letters and replaces the row number, so a source cell
				        // C7 copied as relative row 5 with no offset becomes C5.
				        cell.CellReference = string.Format("{0}{1}", GetColumnName(cell.CellReference), GetRowIndex(_numDataRows + 1));
				        _excelWriter.WriteElement(cell);
			        }
		        }

		        //Up number rows read in source data
		        if (_excelReader.ElementType == typeof(Row) && _excelReader.IsStartElement)
		        {
			        numDataRowsInSource++;
		        }

		        //End of sheet data element- break out of loop
		        if (_excelReader.ElementType == typeof(SheetData) && _excelReader.IsEndElement)
		        {
			        break; 
		        }
	        }
        }

        /// <summary>
        /// Returns the first run of letters in the reference, so "AB12" gives "AB".
        /// </summary>
        private static string GetColumnName(string cellReference)
        {
            var regex = new Regex("[A-Za-z]+");
            return regex.Match(cellReference).Value;
        }

        /// <summary>
        /// Closes document
        /// </summary>
        public void Close()
        {
            // Clearing the field makes repeated calls do nothing.
            if (_doc != null)
            {
                _doc.Close();
                _doc.Dispose();
            }

            _doc = null;
        }

        /// <summary>
        /// Destructor for object
        /// </summary>
        ~ExcelDataWriter()
        {
            // Passes false, so the finalizer does not close the document; only Dispose or Close
            // do.
            Dispose(false);
        }

        /// <summary>
        /// Disposes object
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
            }
        }

        /// <summary>
        /// Writes row of data to destination
        /// </summary>
        private void WriteRow(IPipelineBufferWrapper buffer, List<ExcelColumnInfo> columns, int numDataRows, int numCols, OpenXmlWriter excelWriter, Dictionary<int, uint> filterMappings)
        {
            // The numDataRows parameter already holds the absolute row index.
            r.RowIndex = (uint)numDataRows;

            // Spans holds the starting column and the column count, such as "2:3" for StartColumn
            // 2 and three columns; a StartColumn of 0 or less is treated as 1.
            int startingCol = (_startColumn <= 0) ? 1 : _startColumn;
	        r.Spans = new ListValue<StringValue>() { InnerText = string.Format(CultureInfo.InvariantCulture, "{0}:{1}", startingCol, numCols) };

	        // All values are read before the row is started, so an unreadable buffer value throws
	        // before any part of this row is written.
	        var values = columns.Select(c => GetValueFromBuffer(buffer, c.BufferIndex)).ToList();
	        int valueIndex = 0;

	        excelWriter.WriteStartElement(r);

            foreach (ExcelColumnInfo column in columns)
            {
                uint? styleIndex = null;
                // Columns with no mapped style pass a null style index, which makes text and date
                // cells explicit strings.
                if (filterMappings.ContainsKey(column.ColumnIndex))
                {
                    styleIndex = filterMappings[column.ColumnIndex];
                }

                // The values list is in the same order as columns, so the running index pairs each
                // value with its column.
                WriteCell(excelWriter, values[valueIndex++], GetColumnIndex(column.ColumnIndex), numDataRows, styleIndex);

            }

            excelWriter.WriteEndElement();
        }

        /// <summary>
        /// Returns the value from the buffer, handles null types
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="index"></param>
        /// <returns></returns>
        private static object GetValueFromBuffer(IPipelineBufferWrapper buffer, int index)
        {
            object value = null;

            // Return String.Empty if the value is null or DBNull
            if (buffer.IsNull(index) || buffer[index].Equals(DBNull.Value) || buffer[index] == null)
            {
                // Null and DBNull become an empty string, which WriteCell writes as an empty text
                // cell rather than skipping the cell.
                return string.Empty;
            }

            value = buffer[index];

            //Handle message queue, image, and document columns
            var longs = value as BlobColumn;
            // Non-blob values are returned unchanged, and WriteCell picks the cell type from their
            // runtime type.
            if (longs == null)
            {
                return value;
            }

            switch (longs.ColumnInfo.DataType)
            {
                case DataType.DT_IMAGE:
                    // Image blobs are read whole and stored as Base64 text; Convert.ToInt32 throws
                    // OverflowException for a length above int.MaxValue.
                    return Convert.ToBase64String(longs.GetBlobData(0, Convert.ToInt32(longs.Length)));
                case DataType.DT_NTEXT:
                case DataType.DT_TEXT:
                    return buffer.GetString(index);
                default:
                    // Any other blob type throws, which Write treats as a row error.
                    throw new Exception("Unhandled long data found in buffer for excel destination.");
            }
        }

        private static void AddColumnWidths(List<ExcelColumnInfo> columns, OpenXmlWriter excelWriter)
        {
            foreach (ExcelColumnInfo column in columns)
            {
                uint index = (uint)column.ColumnIndex;
                // Every column gets this same custom width; no width is derived from the data.
                var size = new DoubleValue(8.43);
                excelWriter.WriteElement(new Column { Min = index, Max = index, CustomWidth = true, Width = size });
            }
        }

        /// <summary>
        /// Instantiates a stylesheet by creating the styles required to output the columns (excelcolumninfo), then saves it to the workbookpart. Returns the stylesheet for later reference
        /// </summary>
        /// <param name="columns"></param>
        /// <param name="part"></param>
        /// <returns></returns>
        private static CustomStylesheet BuildStylesheet(List<ExcelColumnInfo> columns, WorkbookPart part)
        {
            // Reuses the workbook's styles part when it has one, otherwise adds one, then
            // CustomStylesheet adds the column styles and saves. The returned object's Filters
            // lists those styles by Style text.
            var styleSheetPart = part.WorkbookStylesPart ?? part.AddNewPart<WorkbookStylesPart>();
            var generator = new CustomStylesheet(columns, styleSheetPart);
            generator.Save(styleSheetPart);
            return generator;
        }

        private static Dictionary<int, uint> BuildFilterMappings(List<ExcelColumnInfo> columns, List<ExcelStyle> filters)
        {
            var lookupDic = new Dictionary<int, uint>();
            foreach (var column in columns.Where(x => !string.IsNullOrEmpty(x.Style)))
            {
                // The first style with matching Style text supplies the StyleId. Dictionary.Add
                // throws if two styled columns share a ColumnIndex.
                var filter = filters.FirstOrDefault(x => x.Style == column.Style);
                lookupDic.Add(column.ColumnIndex, filter.StyleId);
            }

            return lookupDic;
        }

        /// <summary>
        /// Adds table parts to sheet part. Uses a fairly common template.
        /// </summary>
        /// <param name="part"></param>
        /// <param name="excelTableName"></param>
        /// <param name="reference"></param>
        /// <param name="columns"></param>
        /// <param name="addAutoFilters"></param>
        private static void PopulateTableDefinitionPart(TableDefinitionPart part, string excelTableName, string reference, List<ExcelColumnInfo> columns, bool addAutoFilters)
        {

	        // The table Id is a random number from 1000 to 9999, since the upper bound of Next is
	        // exclusive.
	        var rand = new Random();
	        int randomNum = rand.Next(1000,10000);

	        var table = new Table { Id = (uint)randomNum, Name = excelTableName, DisplayName = excelTableName, Reference = reference, TotalsRowShown = false };
            AutoFilter filter = null;
            if (addAutoFilters)
            {
                filter = new AutoFilter { Reference = reference };
            }

            // Each TableColumn takes its Id from ColumnIndex and its Name from the column's Name;
            // Count is the number of output columns.
            var tableColumns = new TableColumns { Count = (uint)columns.Count };
            foreach (ExcelColumnInfo column in columns)
            {
                tableColumns.Append(new TableColumn { Id = (uint)column.ColumnIndex, Name = column.Name });
            }

            var tableStyleInfo = new TableStyleInfo
            {
                Name = "TableStyleMedium9",
                ShowFirstColumn = false,
                ShowLastColumn = false,
                ShowRowStripes = true,
                ShowColumnStripes = false
            };

	        // The autoFilter goes before tableColumns and tableStyleInfo, the order the table
	        // schema requires.
	        if (addAutoFilters)
            {
                table.Append(filter);
            }

            table.Append(tableColumns);
            table.Append(tableStyleInfo);

            part.Table = table;
        }

        /// <summary>
        /// Gets the column representation from the column number (A, B, C)
        /// </summary>
        /// <param name="columnNumber"></param>
        /// <returns></returns>
        private static string GetColumnId(int columnNumber)
        {
            // To store result (Excel Column Name)
            string columnName = "";

            // Converts a 1-based number to base-26 letters with no zero digit. For 28 the first
            // letter is B, then 27 / 26 = 1 gives A, so the result is "AB"; 26 gives "Z". Inputs
            // below 1 produce a character outside A to Z.
            do
            {
                // Find remainder
                columnName = ((char)(((columnNumber - 1) % 26) + 65)).ToString() + columnName;

                // Calculate next column number
                columnNumber = (columnNumber - 1) / 26;

            } while (columnNumber != 0);

            return columnName;
        }

        /// <summary>
        /// Clears only style and type; callers set CellReference and the CellValue text afterwards.
        /// </summary>
        private void ResetCell()
        {
            cell.StyleIndex = null;
	        cell.DataType = null;
        }

        private void WriteColumnHeader(OpenXmlWriter excelWriter, string value, int columnIndex, int rowIndex, uint? styleIndex)
		{
            ResetCell();
            // Headers are always explicit strings and get a fresh CellValue on the shared cell.
            cell.DataType = CellValues.String;
	        cell.CellValue = new CellValue();
            cell.CellValue.Text = value;

	        if (styleIndex != null)
			{
				cell.StyleIndex = styleIndex.Value;
			}
            
            // Column 2 and row 5 give the reference "B5".
            cell.CellReference = string.Format(CultureInfo.InvariantCulture,"{0}{1}", GetColumnId(columnIndex), rowIndex);
			excelWriter.WriteElement(cell);
		}

        /// <summary>
        /// Each branch returns the shared cell, so outCell and cell are the same object, and the
        /// reference is set just before the write.
        /// </summary>
        private void WriteCell(OpenXmlWriter excelWriter, object val, int columnIndex, int rowIndex, uint? styleIndex)
        {
            // Null values don't get handled
            if (val == null)
            {
                return;
            }

            Cell outCell;

            // Switch case to choose cell types
            Type t = val.GetType();
            // Types are matched exactly, so byte, bool and unsigned integers fall through to
            // GetGeneralCell.
            if (t == typeof(string))
            {
                outCell = GetTextCell(val, styleIndex);
            }
            else if (t == typeof(DateTime))
            {
                outCell = GetDateTimeCell(Convert.ToDateTime(val), styleIndex);
            }
            else if (t == typeof(short) || t == typeof(int) || t == typeof(long))
            {
                outCell = GetIntegerCell(val, styleIndex);
            }
            else if (t == typeof(float) || t == typeof(double) || t == typeof(decimal))
            {
                outCell = GetDecimalCell(val, styleIndex);
            }
            else
            {
                outCell = GetGeneralCell(val, styleIndex);
            }

            outCell.CellReference = string.Format(CultureInfo.InvariantCulture, "{0}{1}", GetColumnId(columnIndex), rowIndex);
            excelWriter.WriteElement(outCell);
        }

        /// <summary>
        /// With a style, the date is stored as an OLE Automation serial for the style to format (1
        /// January 2000 is 36526). Without one, it becomes invariant text such as "01/01/2000
        /// 00:00:00".
        /// </summary>
        private Cell GetDateTimeCell(DateTime value, uint? styleIndex)
        {
            ResetCell();
            if (styleIndex != null)
            {
                cell.CellValue.Text = value.ToOADate().ToString(CultureInfo.InvariantCulture);
                cell.StyleIndex = styleIndex.Value;
            }
            else
            {
                cell.DataType = CellValues.String;
                cell.CellValue.Text = value.ToString(CultureInfo.InvariantCulture);
            }
            return cell;
        }

        /// <summary>
        /// With a style the type is left unset, so the SpreadsheetML default number type applies;
        /// otherwise the value is an explicit string.
        /// </summary>
        private Cell GetGeneralCell(object value, uint? styleIndex)
        {
            ResetCell();
            cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (styleIndex != null)
            {
                cell.StyleIndex = styleIndex.Value;
            }
            else
            {
                cell.DataType = CellValues.String;
            }
            return cell;
        }

        /// <summary>
        /// Same as GetGeneralCell: a styled text cell has no DataType, so the default number type
        /// applies to its text.
        /// </summary>
        private Cell GetTextCell(object value, uint? styleIndex)
        {
            ResetCell();
            cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (styleIndex != null)
            {
                cell.StyleIndex = styleIndex.Value;
            }
            else
            {
                cell.DataType = CellValues.String;
            }
            return cell;
        }

        /// <summary>
        /// Integer types become explicit number cells; a style only adds formatting.
        /// </summary>
        private Cell GetIntegerCell(object value, uint? styleIndex)
        {
            ResetCell();
            cell.DataType = CellValues.Number;
            cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (styleIndex != null)
            {
                cell.StyleIndex = styleIndex.Value;
            }
            return cell;
        }

        /// <summary>
        /// Float, double and decimal become number cells. Invariant culture keeps a point as the
        /// decimal separator, so 1.5 is written as "1.5" whatever the thread culture.
        /// </summary>
        private Cell GetDecimalCell(object value, uint? styleIndex)
        {
            ResetCell();
            cell.DataType = CellValues.Number;
            cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (styleIndex != null)
            {
                cell.StyleIndex = styleIndex.Value;
            }
            return cell;
        }
    }
}
