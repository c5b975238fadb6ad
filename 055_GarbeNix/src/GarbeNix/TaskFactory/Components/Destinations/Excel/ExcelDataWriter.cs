#region Using Directives

using GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using InputCaching;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

#endregion

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Serializable class for sending the data written to excel 
    /// between the Design and Execution instances.  This should 
    /// only be accessed via the Task! It is public only for serialization.
    /// </summary>
    [Serializable]
    public class ExcelDataWriter : MarshalByRefObject, IDisposable
    {
        #region Private Properties

        /// <summary>
        /// List of columns to be written to the excel file.
        /// </summary>
        private readonly List<ExcelColumnInfo> _columns;

        /// <summary>
        /// Option selected for existing data in the excel file.
        /// </summary>
        private readonly ExistingDataOption _option;

        /// <summary>
        /// Indicates if the columns should be written as the first row
        /// of the excel file.
        /// </summary>
        private readonly bool _columnsInFirstRow;

        /// <summary>
        /// Indicates if the auto filters should be attached to the columns.
        /// </summary>
        private readonly bool _addAutoFilters;

        /// <summary>
        /// The value indicating how many rows the data should be offset from 
        /// the top left corner of the excel file.
        /// </summary>
        private readonly int _startRow;

        /// <summary>
        /// The value indicating how many columns the data should be offset from 
        /// the top left corner of the excel file.
        /// </summary>
        private readonly int _startColumn;

        /// <summary>
        /// The RowID associated with this instance of the Excel Writer.
        /// </summary>
        private readonly int _outputId;

        /// <summary>
        /// Identifies the last column (index) of the columns that map to the external columns on the 
        /// destination output. It is used to add any description of the error as an extended column
        /// for rows that are being redirected to the error output. This is expected to throw an 
        /// index out of range exception if a value other than -1 is set when the error output is
        /// not attached to any destination.
        /// </summary>
        private readonly int _errorRowDescriptionIndex;

        /// <summary>
        /// Deteremines what to do with error rows if the component is configured to redirect error 
        /// rows.
        /// </summary>
        private readonly DTSRowDisposition _rowDisposition;

        /// <summary>
        /// Flag indicating if an excel table object should be created in the excel output
        /// when the file is finalized.
        /// </summary>
        private readonly bool _createTable;

        /// <summary>
        /// The name of the excel table if the file is required to be 
        /// built as an excel table.
        /// </summary>
        private readonly string _excelTableName;

        /// <summary>
        /// The spreadsheet document opened for the existing or newly 
        /// created excel file.
        /// </summary>
        [NonSerialized]
        private SpreadsheetDocument _workbookDocument;

        /// <summary>
        /// The number of rows that currently exist in the excel file.
        /// </summary>
        private int _numDataRows;

        /// <summary>
        /// The row number of the first row written (the header, if any), where a table starts.
        /// </summary>
        private int _tableStartRow;

        /// <summary>
        /// Dictionary of the column indexes and style ids.
        /// </summary>
        private Dictionary<int, UInt32> _filterMappings;
        #endregion

        /// <summary>
        /// Excel table definition part to be used to create an excel table in the output.
        /// </summary>
        [NonSerialized]
        private TableDefinitionPart _tableDefinitionPart;

        /// <summary>
        /// Number of rows of data that have been successfully buffered to the excel writer.
        /// </summary>
        private int _rowsWritten;

        /// <summary>
        /// Original sheet identified in the excel writer for overwriting purposes.
        /// </summary>
        private string _origninalSheetId;

        /// <summary>
        /// New worksheet part to be used to replace the original worksheet part on the
        /// finalization step.
        /// </summary>
        [NonSerialized]
        private WorksheetPart _replacementWorksheetPart;

        /// <summary>
        /// Id of the replacement worksheet part to be used to reattach the new worksheet
        /// part to the workbook.
        /// </summary>
        private string _replacementPartId;

        /// <summary>
        /// Id of a new table defintion part being added to the file.
        /// </summary>
        private string _newTablePartId;

        /// <summary>
        /// Open XML reader to read data from the original worksheet.
        /// </summary>
        [NonSerialized]
        private OpenXmlReader _reader;

        /// <summary>
        /// Open XML writer to write data to the new data writer.
        /// </summary>
        [NonSerialized]
        private OpenXmlWriter _writer;

        /// <summary>
        /// The number of columns in the buffer to be read from.
        /// </summary>
        private int _numberOfColumns;

        /// <summary>
        /// The workbook part and the original worksheet part.
        /// </summary>
        [NonSerialized]
        private WorkbookPart _workbookPart;
        [NonSerialized]
        private WorksheetPart _originalWorksheetPart;

        /// <summary>
        /// The sheet views, sheet properties, and sheet format proerties of the 
        /// original worksheet.
        /// </summary>
        [NonSerialized]
        private WorksheetElements _sheet;
        [NonSerialized]
        private Row _row = new Row();
        [NonSerialized]
        private Cell _cell = new Cell();

        /// <summary>
        /// Offset in columns calculated from the left of the spreadsheet
        /// to the first column of the data.
        /// </summary>
        private int _columnOffset;

        /// <summary>
        /// Offset in rows calculated from the top of the spreadsheet
        /// to the first row of the data.
        /// </summary>
        private int _rowOffset;

        #region Constructors

        /// <summary>
        /// Creates a new instance of ExcelDataWriter.
        /// </summary>
        public ExcelDataWriter(String filePath, String sheetName, List<ExcelColumnInfo> columns,
            ExistingDataOption option, bool columnsInFirstRow, bool createTable, string excelTableName,
            bool addAutoFilters, int startRow, int startColumn, int outputId, int errorRowDescriptionIndex,
            DTSRowDisposition rowDisposition)
        {	
            if(columns == null)
            {
                throw new ArgumentNullException("columns");
            }

            _columns				= columns;
            _option					= option;
            _columnsInFirstRow		= columnsInFirstRow;
            _addAutoFilters			= addAutoFilters;
            _startRow				= startRow;
            _startColumn			= startColumn;
            _outputId				= outputId;
            _errorRowDescriptionIndex	= errorRowDescriptionIndex;
            _rowDisposition			= rowDisposition;
            _createTable			= createTable;
            _excelTableName			= excelTableName;
            _numberOfColumns		= _columns.Count;
            _sheet					= new WorksheetElements();

            // Append ignores the start row and start column, because appended rows follow the
            // existing rows directly.
            if(option != ExistingDataOption.Append)
            {
                // Start values are 1-based, so a start row of 1 gives no offset.
                _rowOffset				= _startRow - 1;
                _columnOffset			= _startColumn - 1;
            }

            if(string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            if(!File.Exists(filePath))
            {
                CreateWorkbook(filePath, sheetName);
            }

			// The file is opened only after CreateWorkbook has closed its own handle, so a missing
			// file is created and then reopened read-write here.
			_workbookDocument		= SpreadsheetDocument.Open(filePath, true);
            _workbookPart           = _workbookDocument.WorkbookPart;
            try
            {
                _originalWorksheetPart  = GetWorksheetPart(_workbookPart, sheetName);
            }
            catch(SheetNotFoundException)
            {
                // A missing sheet is added to the existing workbook. A second lookup failure is
                // deliberately left to propagate.
                CreateWorksheet(sheetName);
                // if this fails again after creating the workbook, an exception should be generated.
                _originalWorksheetPart = GetWorksheetPart(_workbookPart, sheetName);
            }

            // Styles are saved into the workbook before any cells are written, so the style ids in
            // _filterMappings are valid when cells refer to them.
            var styleSheet          = CreateStylesheet(columns, _workbookPart) ;
            _filterMappings         = GetColumnStyleMappings(columns, styleSheet.Filters);

            _origninalSheetId		= _workbookPart.GetIdOfPart(_originalWorksheetPart);
			// All output goes to a new worksheet part, and the original part is swapped out only
			// in FinishDocument, so the original is read while the new one is being written.
			_replacementWorksheetPart= _workbookPart.AddNewPart<WorksheetPart>();
            _replacementPartId      = _workbookPart.GetIdOfPart(_replacementWorksheetPart);
            // The original relationships are shared with the replacement part under the same ids,
            // so copied elements that refer to them stay valid. When a new table is created, it
            // takes the place of the original tables.
            foreach(var idPart in _originalWorksheetPart.Parts)
            {
                if(createTable && idPart.OpenXmlPart is TableDefinitionPart)
                {
                    continue;
                }
                _replacementWorksheetPart.AddPart(idPart.OpenXmlPart, idPart.RelationshipId);
            }
            foreach(var rel in _originalWorksheetPart.HyperlinkRelationships)
            {
                _replacementWorksheetPart.AddHyperlinkRelationship(rel.Uri, rel.IsExternal, rel.Id);
            }
            foreach(var rel in _originalWorksheetPart.ExternalRelationships)
            {
                _replacementWorksheetPart.AddExternalRelationship(rel.RelationshipType, rel.Uri, rel.Id);
            }
            _newTablePartId         = string.Empty;

            if(createTable)
            {
                // The table part is created now so its relationship id can be written into
                // tableParts before the table content exists.
                _tableDefinitionPart= _replacementWorksheetPart.AddNewPart<TableDefinitionPart>();
                _newTablePartId     = _replacementWorksheetPart.GetIdOfPart(_tableDefinitionPart);
            }

            _reader                 = OpenXmlReader.Create(_originalWorksheetPart);
            _writer                 = OpenXmlWriter.Create(_replacementWorksheetPart);

            // The worksheet start, the copied leading elements, the columns and the header are
            // written immediately, leaving sheetData open for Write.
            WriteSheetData();
        }


        #endregion

        public int NumberOfRowsWritten
        {
            get { return _rowsWritten; }
        }
        #region Private Methods

        /// <summary>
        /// Obtains the number of rows with offset.
        /// </summary>
        private int RowNumberWithOffset(int zeroRow)
        {
            return zeroRow + _rowOffset;
        }

        /// <summary>
        /// Obtains the column number with offste.
        /// </summary>
        private int ColumnNumberWithOffset(int zeroColumn)
        {
            return zeroColumn + _columnOffset;
        }

        /// <summary>
        /// Creates a worksheet in an existing workbook.
        /// </summary>
        private void CreateWorksheet(string name)
        {
            WorksheetPart worksheetPart = _workbookPart.AddNewPart<WorksheetPart>();
            Sheets sheets = _workbookPart.Workbook.GetFirstChild<Sheets>();
            // The new sheet id is one more than the highest existing id. Max throws if the
            // workbook has no sheets.
            uint sheetId = sheets.Elements<Sheet>().Select(x => x.SheetId.Value).Max() + 1;

            Sheet sheet = new Sheet()
                {
                    Id = _workbookPart.GetIdOfPart(worksheetPart),
                    SheetId = sheetId,
                    Name = name
                };

            sheets.Append(sheet);

            var writer = OpenXmlWriter.Create(worksheetPart);
            writer.WriteStartElement(new Worksheet());
            writer.WriteStartElement(new SheetData());
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.Close();
            writer.Dispose();

            _workbookPart.Workbook.Save();
        }

        /// <summary>
        /// Reads the original data from the file and preps the new
        /// file with all of the original data, stylings, and new worksheet.
        /// </summary>
        private void ReadOriginalData(ref WorksheetElements sheet)
        {
            while(_reader.Read())
            {
                // If we are at the beginning of inside of the sheet view node 
                // save the sheet views node and continue. 
                if(_reader.ElementType == typeof(SheetViews) && !_reader.IsEndElement)
                {
                    sheet.SheetViews = (SheetViews)_reader.LoadCurrentElement();
                }

                // If we are at the beginning of the sheet properties node, 
                // save the node and continue.
                if(_reader.ElementType == typeof(SheetProperties))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.SheetProperties = (SheetProperties)_reader.LoadCurrentElement();
                    }
                }

                // If we are at the beginning of the sheet format properties node,
                // save the node and continue. 
                if(_reader.ElementType == typeof(SheetFormatProperties) && !_reader.IsEndElement)
                {
                    sheet.SheetFormatProperties = (SheetFormatProperties)_reader.LoadCurrentElement();
                }

                // If we are at the beginning of the sheet data node
                // stop reading from the file.  We will handle that later.
                if(_reader.ElementType == typeof(SheetData))
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Reads through the remainder of the original file
        /// looking for post sheet data items.
        /// </summary>
        private void ReadRemainderOfOriginalSheet(ref WorksheetElements sheet)
        {
            while(_reader.Read())
            {
                if(_reader.ElementType == typeof(SheetCalculationProperties))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.SheetCalculationProperties = (SheetCalculationProperties)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType ==  typeof(SheetProtection))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.SheetProtection = (SheetProtection)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(ProtectedRanges))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.ProtectedRanges = (ProtectedRanges)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(WebPublishItems))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.WebPublishItems = (WebPublishItems)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(Scenarios))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.Scenarios = (Scenarios)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(AutoFilter))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.AutoFilter = (AutoFilter)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(SortState))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.SortState = (SortState)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(DataConsolidate))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.DataConsolidate = (DataConsolidate)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(CustomSheetViews))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.CustomSheetViews = (CustomSheetViews)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(MergeCells))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.MergeCells = (MergeCells)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(PhoneticProperties))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.PhoneticProperties = (PhoneticProperties)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(ConditionalFormatting))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.ConditionalFormatting = (ConditionalFormatting)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(DataValidations))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.DataValidations = (DataValidations)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(Hyperlinks))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.Hyperlinks = (Hyperlinks)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(PrintOptions))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.PrintOptions = (PrintOptions)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(PageMargins))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.PageMargins = (PageMargins)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(PageSetup) && !_reader.IsEndElement)
                {
                    sheet.PageSetup = (PageSetup)_reader.LoadCurrentElement();
                }

                if(_reader.ElementType == typeof(HeaderFooter))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.HeaderFooter = (HeaderFooter)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(RowBreaks))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.RowBreaks = (RowBreaks)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(ColumnBreaks) && !_reader.IsEndElement)
                {
                    sheet.ColumnBreaks = (ColumnBreaks)_reader.LoadCurrentElement();
                }

                if(_reader.ElementType == typeof(CustomProperties))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.CustomProperties = (CustomProperties)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(CellWatches))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.CellWatches = (CellWatches)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(IgnoredErrors))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.IgnoredErrors = (IgnoredErrors)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(Drawing))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.Drawing = (Drawing)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(DrawingHeaderFooter) && !_reader.IsEndElement)
                {
                    sheet.DrawingHeaderFooter = (DrawingHeaderFooter)_reader.LoadCurrentElement();
                }

                if(_reader.ElementType == typeof(Picture) && !_reader.IsEndElement)
                {
                    sheet.Picture = (Picture)_reader.LoadCurrentElement();
                }

                if(_reader.ElementType == typeof(OleObjects) && !_reader.IsEndElement)
                {
                    sheet.OleObjects = (OleObjects)_reader.LoadCurrentElement();
                }
                
                if(_reader.ElementType == typeof(Controls))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.Controls = (Controls)_reader.LoadCurrentElement();
                    }
                }

                if(_reader.ElementType == typeof(TableParts))
                {
                    if(!_reader.IsEndElement)
                    {
                        sheet.TableParts = (TableParts)_reader.LoadCurrentElement();
                    }
                }
            }
        }

        /// <summary>
        /// Writes the header data to the new worksheet including
        /// all styling.
        /// </summary>
        private void WriteSheetData()
        {
            // Start a new excel worksheet which will contain the new data.
            _writer.WriteStartElement(new Worksheet());
            ReadOriginalData(ref _sheet);
            WriteElement(_sheet.SheetProperties);
            WriteElement(_sheet.SheetViews);
            WriteElement(_sheet.SheetFormatProperties);

            var columns = new Columns();
            _writer.WriteStartElement(columns);
            WriteColumns(_columns, _writer);
            _writer.WriteEndElement();

            _writer.WriteStartElement(new SheetData());
            // In Append mode every existing row is copied unchanged and counted, so new rows
            // continue after the last existing one. In other modes the original rows are left in
            // the reader for WriteRemainderOfOriginalSheet.
            if(_option == ExistingDataOption.Append)
            {
                while(_reader.Read())
                {
                    // Reaching any end element, or another SheetData element, means the existing
                    // rows have been read through.
                    if(_reader.ElementType == typeof(SheetData) || _reader.IsEndElement)
                    {
                        break;
                    }
                    if(_reader.ElementType == typeof(Row))
                    {
                        if(_reader.IsStartElement)
                        {
                            Row r = (Row)_reader.LoadCurrentElement();
                            // The last existing row number is kept, so new rows follow it even
                            // when the existing rows have gaps.
                            _numDataRows = r.RowIndex != null ? Math.Max(_numDataRows, (int)r.RowIndex.Value) : _numDataRows + 1;
                            _writer.WriteElement(r);
                        }
                    }
                }
            }

            // The header row takes the next row number, so in Append mode it is written below the
            // existing rows, not at the top.
            _tableStartRow = RowNumberWithOffset(_numDataRows + 1);
            if(_columnsInFirstRow)
            {
                _row.RowIndex = (uint)RowNumberWithOffset(_numDataRows+1);
                _writer.WriteStartElement(_row);
                foreach   (var col in _columns)
                {
                    WriteCell(_writer, col.ExcelColumnHeader,
                        ColumnNumberWithOffset(col.ColumnIndex), RowNumberWithOffset(_numDataRows + 1), null);
                }
                _numDataRows++;
                _writer.WriteEndElement();
            }

        }

        /// <summary>
        /// Gets the worksheet part from the workbook part with the given worksheet name.
        /// </summary>
        private static WorksheetPart GetWorksheetPart(WorkbookPart work, string sheetName)
        {
            var sheet = work.Workbook.Descendants<Sheet>().FirstOrDefault(s => s.Name == sheetName);

            if(sheet == null)
            {
                throw new SheetNotFoundException(string.Format(CultureInfo.InvariantCulture,
                    "Could not find sheet with name {0}", sheetName));
            }

            // Retrive a reference to the worksheet part.
            return work.GetPartById(sheet.Id) as WorksheetPart;
        }

        /// <summary>
        /// Creates a new workbook with one sheet with the given sheet.
        /// </summary>
        private static void CreateWorkbook(string filePath, string sheetName)
        {
            // Create a spreadsheet document.
            SpreadsheetDocument spreadsheet =  SpreadsheetDocument.Create(filePath, SpreadsheetDocumentType.Workbook);

            // Add a WorkbookPart to the document.
            WorkbookPart workbookpart = spreadsheet.AddWorkbookPart();
            workbookpart.Workbook = new Workbook();

            // Add Sheets to the Workbook.
            Sheets sheets = workbookpart.Workbook.AppendChild<Sheets>(new Sheets());

            WorksheetPart worksheetPart = workbookpart.AddNewPart<WorksheetPart>();
            Sheet sheet = new Sheet()
            {
                Id = spreadsheet.WorkbookPart.GetIdOfPart(worksheetPart),
                SheetId = 1,
                Name = sheetName
            };

            sheets.Append(sheet);

            var writer = OpenXmlWriter.Create(worksheetPart);
            writer.WriteStartElement(new Worksheet());
            writer.WriteStartElement(new SheetData());
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.Close();
            writer.Dispose();

            // Close the document.
            spreadsheet.Close();
            spreadsheet.Dispose();
        }

        /// <summary>
        /// Processes the row from the buffer and sends it to excel.
        /// </summary>
        public void Write(IPipelineBufferWrapper buffer)
        {
            if(buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            // A fresh CellValue is set because the typed Write helpers assign text to
            // _cell.CellValue without creating one.
            _cell.CellValue = new CellValue();

            while(buffer.NextRow())
            {
                // A failure on one row is handled according to the row disposition, and the row
                // counters advance only for rows that were written successfully.
                try
                {
                    WriteDataRow(buffer, _columns, RowNumberWithOffset(_numDataRows+1), _numberOfColumns,
                                        _writer, _filterMappings);
                    _numDataRows++;
                    _rowsWritten++;
                }
                catch(Exception ex)
                {
                    WriteErrorRow(buffer, ex);
                }
            }

        }

        /// <summary>
        /// Handles writing a rows that were unsucessful to the excel destination to
        /// an error output over the Excel Destination, ignoring the row, or failing
        /// the Destination component.
        /// </summary>
        /// <param name="buffer">Buffer containing the row.</param>
        /// <param name="ex">Exception that occurred while being processed.</param>
        private void WriteErrorRow(IPipelineBufferWrapper buffer, Exception ex)
        {
            // Ignore and NotUsed drop the row silently. Redirect records the message and sends the
            // row to the error output. Fail rethrows, which stops the component.
            switch(_rowDisposition)
            {
                case DTSRowDisposition.RD_NotUsed:
                case DTSRowDisposition.RD_IgnoreFailure:
                    break;
                case DTSRowDisposition.RD_RedirectRow:
                    // -1 means no error description column is available; any other value must be a
                    // valid buffer column.
                    if(_errorRowDescriptionIndex > -1)
                    {
                        buffer[_errorRowDescriptionIndex] = ex.Message;
                    }

                    buffer.DirectErrorRow(_outputId, 1000, 0);
                    break;
                case DTSRowDisposition.RD_FailComponent:
                    throw ex;
            }
        }

        /// <summary>
        /// Writes the given element to the excel writer.
        /// </summary>
        private void WriteElement(OpenXmlElement element)
        {
            if(element == null)
            {
                return;
            }

            // The element is cloned before writing so the stored original is not attached to the
            // writer's output.
            OpenXmlElement newElement = element.CloneNode(true);
            _writer.WriteElement(newElement);
        }

        /// <summary>
        /// Finishes the document with any data that remained to
        /// be written.
        /// </summary>
        public void FinishDocument()
        {
            // Order matters: remaining original rows go inside sheetData first, then sheetData is
            // closed, then the trailing sheet elements are written, then the worksheet element is
            // closed.
            WriteRemainderOfOriginalSheet();

            // Close the writer for writing.
            _writer.WriteEndElement();
            FinishDataWrite();

            _reader.Close();
            _writer.WriteEndElement();
            _writer.Close();

            // The workbook's sheet entry is pointed at the replacement part before the original
            // part is deleted, so the sheet name and sheet id stay the same while the content is
            // swapped.
            var originalSheet = _workbookPart.Workbook.Descendants<Sheet>().First(c => IsSheet(c));
            originalSheet.Id.Value = _replacementPartId;
            _workbookPart.DeletePart(_originalWorksheetPart);

            if(_createTable)
            {
                // The range runs from the first written row and column to the last. For example,
                // a start of column 2, row 3, with 4 columns and 10 data rows plus the header
                // gives "B3:E13" when the row offset is 2.
                string rangeValues = string.Format("{0}{1}:{2}{3}",
                    GetExcelColumnName(ColumnNumberWithOffset(_columns.Min(c => c.ColumnIndex))), _tableStartRow,
                    GetExcelColumnName(ColumnNumberWithOffset(_columns.Max(c => c.ColumnIndex))), RowNumberWithOffset(_numDataRows));

                CreateExcelTable(_tableDefinitionPart, _excelTableName, rangeValues, _columns, _addAutoFilters);
            }
        }

        /// <summary>
        /// Finishes the data write aspect of the excel writer by reading the remainder
        /// of the writer and saving the pertinent content to the existing writer.
        /// </summary>
        private void FinishDataWrite()
        {
            ReadRemainderOfOriginalSheet(ref _sheet);

            WriteElement(_sheet.SheetCalculationProperties);
            WriteElement(_sheet.SheetProtection);
            WriteElement(_sheet.ProtectedRanges);
            WriteElement(_sheet.Scenarios);
            WriteElement(_sheet.AutoFilter);
            WriteElement(_sheet.SortState);
            WriteElement(_sheet.DataConsolidate);
            WriteElement(_sheet.CustomSheetViews);
            WriteElement(_sheet.MergeCells);
            WriteElement(_sheet.PhoneticProperties);
            WriteElement(_sheet.ConditionalFormatting);
            WriteElement(_sheet.DataValidations);
            WriteElement(_sheet.Hyperlinks);
            WriteElement(_sheet.PrintOptions);
            WriteElement(_sheet.PageMargins);
            WriteElement(_sheet.PageSetup);
            WriteElement(_sheet.HeaderFooter);
            WriteElement(_sheet.RowBreaks);
            WriteElement(_sheet.ColumnBreaks);
            WriteElement(_sheet.CustomProperties);
            WriteElement(_sheet.CellWatches);
            WriteElement(_sheet.IgnoredErrors);
            WriteElement(_sheet.Drawing);
            WriteElement(_sheet.DrawingHeaderFooter);
            WriteElement(_sheet.Picture);
            WriteElement(_sheet.OleObjects);
            WriteElement(_sheet.Controls);
            WriteElement(_sheet.WebPublishItems);

            WriteTableDefinition();
        }

        /// <summary>
        /// Writes the table parts to the excel table if necessary.
        /// </summary>
        private void WriteTableDefinition()
        {
            if(!_createTable)
            {
                WriteElement(_sheet.TableParts);
                return;
            }

            _writer.WriteStartElement(new TableParts() { Count = 1 });
            _writer.WriteElement(new TablePart() { Id = _newTablePartId });
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the remainder of the data to be written.
        /// </summary>
        private void WriteRemainderOfOriginalSheet()
        {
            // In Overwrite mode, original rows beyond the count already written are copied across
            // and renumbered after the new data; the first outputRowsToWrite original rows are
            // dropped. With 3 new rows and 5 original rows, original rows 4 and 5 follow as rows 4
            // and 5 plus the row offset.
            int outputRowsToWrite = _numDataRows;
            if(_option == ExistingDataOption.Overwrite)
            {
                int originalWorksheetRowIndex = 0;
                bool rowJustClosed = false;
                while(_reader.Read())
                {
                    // Rows are counted on their start element below, so this check compares
                    // against the number of original rows seen before the current one.
                    if(originalWorksheetRowIndex >= outputRowsToWrite)
                    {
                        if(_reader.ElementType == typeof(Row) && _reader.IsStartElement)
                        {
                            // The row index uses the running output count, not the original row
                            // number, so kept rows close any gap left by the replaced rows.
                            _row.RowIndex = (uint)RowNumberWithOffset(_numDataRows+1);
                            _writer.WriteStartElement(_row);
                            rowJustClosed = true;
                        }

                        if(_reader.ElementType == typeof(Row) && _reader.IsEndElement && rowJustClosed)
                        {
                            _writer.WriteEndElement();
                            _numDataRows++;
                            rowJustClosed = false;
                        }

                        if(_reader.ElementType == typeof(Cell) && _reader.IsStartElement && rowJustClosed)
                        {
                            Cell c = (Cell)_reader.LoadCurrentElement();
                            // The column letters of the original reference are kept and only the
                            // row number is replaced, so cells stay in their original columns.
                            c.CellReference = string.Format("{0}{1}", GetExcelColumnFromString(c.CellReference), RowNumberWithOffset(_numDataRows + 1));
                            _writer.WriteElement(c);
                        }
                    }

                    if(_reader.ElementType == typeof(Row))
                    {
                        if(_reader.IsStartElement)
                        {
                            originalWorksheetRowIndex++;
                        }
                    }

                    // Stops at the end of sheetData so ReadRemainderOfOriginalSheet resumes with
                    // the elements that follow it.
                    if(_reader.ElementType == typeof(SheetData))
                    {
                        if(_reader.IsEndElement)
                        {
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the excel column letters from a cell reference string.  This is done by regex 
        /// stripping out all of the numbers from the reference returning only the column 
        /// portion of the reference only.
        /// </summary>
        private static string GetExcelColumnFromString(string cellReference)
        {
            var repRegex = new System.Text.RegularExpressions.Regex(@"[A-Za-z]+");
            var retVal = repRegex.Match(cellReference).Value;

            return retVal;
        }
        #endregion

        public void Close()
        {
            if(_workbookDocument != null)
            {	
	            // Closing saves the document, including the swapped worksheet and the table part.
	            _workbookDocument.Close();
            }
            _workbookDocument?.Dispose();
            _workbookDocument = null;
        }

        ~ExcelDataWriter()	
        {
            // The finalizer does not close the document, because other managed objects may already
            // have been finalized.
            Dispose(false);
        }

        #region Public Methods

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool isDisposing)
        {
            if(isDisposing)
            {
                Close();
            }
        }

        #endregion

        /// <summary>
        /// Writes a single data row to the excel output.
        /// </summary>
        private void WriteDataRow(IPipelineBufferWrapper buffer, List<ExcelColumnInfo> columns, 
            int zeroRow, int bufferColumnCount, OpenXmlWriter writer, Dictionary<int, UInt32> filterMappings)
        {
            _row.RowIndex = (uint)zeroRow;

            // The span runs from the start column, or from 1 when the start column is 0 or below,
            // up to the number of buffer columns.
            int startSpan = _startColumn <= 0 ? 1 : _startColumn;
            _row.Spans = new ListValue<StringValue>()
                { InnerText = string.Format(CultureInfo.InvariantCulture, "{0}:{1}", startSpan, bufferColumnCount) };

            var values = columns.Select(col => GetValueFromBuffer(buffer, col.BufferIndex)).ToList();

            writer.WriteStartElement(_row);

            int valueIndex = 0;
            foreach(ExcelColumnInfo col in columns)
            {
                uint? index = null;
                if(filterMappings.ContainsKey(col.ColumnIndex))
                {
                    index = filterMappings[col.ColumnIndex];
                }

                WriteCell(writer, values[valueIndex++], ColumnNumberWithOffset(col.ColumnIndex), zeroRow, index);
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Reads the value from the buffer in the column specified by the int
        /// indicator.
        /// </summary>
        private static object GetValueFromBuffer(IPipelineBufferWrapper buffer, int columnIndex)
        {
            object toReturn = null;

            // Nulls become an empty string, so a null still produces an empty string cell instead
            // of being skipped.
            if(buffer.IsNull(columnIndex) || buffer[columnIndex].Equals(DBNull.Value) || buffer[columnIndex] == null)
            {
                return string.Empty;
            }


            toReturn = buffer[columnIndex];

            BlobColumn blob = toReturn as BlobColumn;
            if(blob != null)
            {
                switch(blob.ColumnInfo.DataType)
                {
                    case DataType.DT_IMAGE:
                        // Image blobs are written as Base64 text; text blobs are read as a string;
                        // any other long type fails the row.
                        toReturn = Convert.ToBase64String(blob.GetBlobData(0, Convert.ToInt32(blob.Length)));
                        break;

                    case DataType.DT_TEXT:
                    case DataType.DT_NTEXT:
                        toReturn = buffer.GetString(columnIndex);
                        break;
                    default:
                        throw new Exception("Unhandled long data found in buffer for excel destination.");
                }
            }

            return toReturn;
        }
 
        #region Private Static Methods

        /// <summary>
        /// Writes the column information to the excel writer.
        /// </summary>
        private static void WriteColumns(List<ExcelColumnInfo> columns, OpenXmlWriter writer)
        {
            foreach (var col in columns)
            {
                uint index = (uint)col.ColumnIndex;
                // Every mapped column gets the same fixed width of 8.43.
                DoubleValue width = new DoubleValue(8.43);
                writer.WriteElement(new Column() { Min = index, Max = index, CustomWidth = true, Width = width });
            }
        }

        /// <summary>
        /// Creates a stylesheet with all styles and sets up the list of the
        /// column indexes and associated filters per column that require filters
        /// for data style columns.
        /// </summary>
        private static CustomStylesheet CreateStylesheet(List<ExcelColumnInfo> columns, WorkbookPart work)
        {
            var wsp			= work.WorkbookStylesPart ?? work.AddNewPart<WorkbookStylesPart>();
            WorkbookStylesPart stylesheet = wsp;

            var result      = new CustomStylesheet(columns, stylesheet);
            result.Save(stylesheet);

            return result;
        }

        /// <summary>
        /// Creates the link between column indexes and Style Indexes.
        /// </summary>
        private static Dictionary<int, UInt32> GetColumnStyleMappings(List<ExcelColumnInfo> columns, List<ExcelStyle> filters)
        {
            Dictionary<int, UInt32> toReturn = new Dictionary<int, uint>();
            // Only styled columns are mapped. A style name with no matching filter makes filter
            // null and throws here.
            foreach(var col in columns.Where(x => !string.IsNullOrEmpty(x.Style)))
            {
                var filter			= filters.FirstOrDefault(x => x.Style == col.Style);
                toReturn.Add(col.ColumnIndex, filter.StyleId);
            }
            return toReturn;
        }

        /// <summary>
        /// Creates an excel table definition from a named range and a list of cell indexes.
        /// </summary>
        private static void CreateExcelTable(TableDefinitionPart tableDefinitionPart, string tableName, 
            string rangeValue, List<ExcelColumnInfo> columnIndexes, bool addAutoFilters)
        {
            var random			= new Random();                
            // The table id is a random number from 1000 to 9999, so two tables in one workbook can
            // rarely receive the same id.
            int randomNumber	= random.Next(1000, 10000);

            uint tableId = (uint)randomNumber;

            Table table = new Table() { 
                Id = tableId, 
                Name = tableName, 
                DisplayName = tableName, 
                Reference = rangeValue,
                TotalsRowShown = false
            };

            AutoFilter autoFilter = null;

            if(addAutoFilters)
            {
                autoFilter = new AutoFilter() { Reference = rangeValue };
            }

            // Table column ids come from ColumnIndex, so the indexes are expected to be unique and
            // to match the table range.
            TableColumns tableColumns= new TableColumns() { Count = (uint)columnIndexes.Count };
            foreach(ExcelColumnInfo colId in columnIndexes)
            {
                ExcelColumnInfo colInfo = colId;
                tableColumns.Append(
                    new TableColumn()
                                {
                                    Id = (uint)colInfo.ColumnIndex,
                                    Name = colInfo.Name
                                });
            }

            TableStyleInfo tableStyleInfo = new TableStyleInfo()
            {
                Name = "TableStyleMedium9",
                ShowFirstColumn = false,
                ShowLastColumn = false,
                ShowRowStripes = true,
                ShowColumnStripes = false
            };

            // The autoFilter is appended before tableColumns because the table schema requires
            // that order.
            if(addAutoFilters)
            {
                table.Append(autoFilter);
            }

            table.Append(tableColumns);
            table.Append(tableStyleInfo);

            tableDefinitionPart.Table = table;
        }

        /// <summary>
        /// Gets the excel column name for the column index.
        /// </summary>
        private static string GetExcelColumnName(int columnNumber)
        {
            string retVal = "";
            do
            {
                // This converts a 1-based column number to letters in bijective base 26, for
                // example 1 gives "A", 27 gives "AA" and 28 gives "AB". Numbers of 0 or less do
                // not give a column name.
                retVal = ((char)(((columnNumber - 1) % 26) + 65)) + retVal;
                columnNumber = (columnNumber - 1) / 26;
            } while(columnNumber != 0);
            return retVal;
        }

        /// <summary>
        /// Resets the cell style and data type for writing.
        /// </summary>
        private void ResetCell()
        {
            // _cell is shared across all writes, so any style and type left from the previous cell
            // must be cleared first.
            _cell.StyleIndex = null;
            _cell.DataType = null;
        }

        /// <summary>
        /// Writes a cell to the open xml writer.
        /// </summary>
        private void WriteCell(OpenXmlWriter writer, string value, int columnIndex, int rowIndex, uint? style)
        {
            ResetCell();
            _cell.DataType = CellValues.String;
            _cell.CellValue = new CellValue();
            _cell.CellValue.Text = value;

            if(style != null)
            {
                _cell.StyleIndex = style.Value;
            }

            _cell.CellReference = string.Format(CultureInfo.InvariantCulture, "{0}{1}",
                GetExcelColumnName(columnIndex), rowIndex);

            writer.WriteElement(_cell);
        }

        /// <summary>
        /// Writes the cells value to the excel writer.
        /// </summary>
        private void WriteCell(OpenXmlWriter writer, object value, int columnIndex, int rowIndex, uint? style)
        {
            if(value == null)
            {
                return;
            }
            Cell c;
            Type type = value.GetType();
            if(type == typeof(string))
            {
                c = WriteString(value, style);
            }
            else if(type == typeof(DateTime))
            {
                c = WriteDate(Convert.ToDateTime(value), style);
            }
            else if(type == typeof(Int16) || type == typeof(Int32) || type == typeof(Int64))
            {
                c = WriteInt(value, style);
            }
            else if(type == typeof(Single) || type == typeof(Double) || type == typeof(Decimal))
            {
                c = WriteDouble(value, style);
            }
            else
            {
                c = WriteUnknown(value, style);
            }
            c.CellReference = string.Format(CultureInfo.InvariantCulture, "{0}{1}",
                    GetExcelColumnName(columnIndex), rowIndex);

            writer.WriteElement(c);
        }

        /// <summary>
        /// Writes a DateTime cell with styles as needed.
        /// </summary>
        private Cell WriteDate(DateTime value, uint? style)
        {
            ResetCell();
            // A styled date is stored as an OLE Automation serial number so the style can format
            // it. An unstyled date is stored as invariant-culture text.
            if(style != null)
            {
                _cell.CellValue.Text = value.ToOADate().ToString(CultureInfo.InvariantCulture);
                _cell.StyleIndex = style.Value;
            }
            else
            {
                _cell.DataType = CellValues.String;
                _cell.CellValue.Text = value.ToString(CultureInfo.InvariantCulture);
            }

            return _cell;
        }

        /// <summary>
        /// Writes an Unknown types cell to the open xml writer.
        /// </summary>
        private Cell WriteUnknown(object value, uint? style)
        {
            ResetCell();

            _cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if(style != null)
            {
                _cell.StyleIndex = style.Value;
            }
            else
            {
                // Styled strings and unknown values are written without a data type, so their cell
                // type comes from the default rather than from string.
                _cell.DataType = CellValues.String;
            }

            return _cell;
        }

        /// <summary>
        /// Writes a string cell to the open xml writer.
        /// </summary>
        private Cell WriteString(object value, uint? style)
        {
            ResetCell();

            _cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if(style != null)
            {
                _cell.StyleIndex = style.Value;
            }
            else
            {
                _cell.DataType = CellValues.String;
            }

            return _cell;
        }

        /// <summary>
        /// Writes an int cell to the wrtier.
        /// </summary>
        private Cell WriteInt(object value, uint? style)
        {
            ResetCell();
            // Integers and floating values are written with invariant culture so the decimal
            // separator is always a point.
            _cell.DataType = CellValues.Number;

            _cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if(style != null)
            {
                _cell.StyleIndex = style.Value;
            }

            return _cell;
        }

        /// <summary>
        /// Writes a double cell to the open xml writer.
        /// </summary>
        private Cell WriteDouble(object value, uint? style)
        {
            ResetCell();
            _cell.DataType = CellValues.Number;

            _cell.CellValue.Text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if(style != null)
            {
                _cell.StyleIndex = style.Value;
            }
   
            return _cell;
        }

        /// <summary>
        /// Identification method for to be used to determine if the
        /// sheet being examined is the sheet being used for reading and writing.
        /// </summary>
        private bool IsSheet(Sheet s)
        {
            // The original sheet is matched by its relationship id, which is captured before the
            // part is replaced.
            return s.Id.Value.Equals(_origninalSheetId);
        }
        #endregion
    }
}
