#define CODE_ANALYSIS

namespace GarbeNix.Common.Sql.DataGrid
{
    using System.ComponentModel;
    using System.Data.SqlClient;
    using System;
    using System.Drawing;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing.Printing;
    using System.Linq;

    using BatchRunner;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql.DataGrid.Formatting;
    using GarbeNix.Common.Sql.Events;
    using GarbeNix.Common.Sql.RowStoreGrid;

    /// <summary>
    /// Holds the rows of a single result set so that they can be shown in a grid, exported and printed.
    /// </summary>
    [Localizable(false)]
    [SuppressMessage(
        "Microsoft.Maintainability",
        "CA1506:AvoidExcessiveClassCoupling",
        Justification = "It's complex.")]
    public sealed class DataGridRows : IDataGrid, System.Collections.Generic.IEnumerable<IGridRow>, System.Collections.IEnumerable
    {
        #region Fields (9)


        private readonly System.Collections.Generic.List<string> gridHeadings = new System.Collections.Generic.List<string>();
        private readonly System.Collections.Generic.List<DataGridRow> gridRows =
            new System.Collections.Generic.List<DataGridRow>();
        private readonly System.Collections.Generic.List<string> gridTypeNames = new System.Collections.Generic.List<string>();
        private readonly System.Collections.Generic.List<System.Type> gridTypes = new System.Collections.Generic.List<System.Type>();
        private readonly System.Collections.Generic.List<bool> unknownAssemblyTypes = new System.Collections.Generic.List<bool>();

        private PrintOptions printOptions;

        private PrintState printState = new PrintState();
        private string xml;

        private event EventHandler<RowsReturnedEvent> OnRowsReturned;


        #endregion Fields

        #region Constructors (4)

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridRows"/> class.
        /// </summary>
        public DataGridRows()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridRows"/> class by deserializing <paramref name="serializedRows"/>.
        /// </summary>
        /// <param name="serializedRows">Rows to be deserialized.</param>
        /// <exception cref="ArgumentNullException"><paramref name="serializedRows"/> must not be null.</exception>
        public DataGridRows(SerializableDataGridRows serializedRows)
        {
            // The copied lists replace the field initialisers, so the headings, type names and
            // unknown-type flags are taken from the serialised data rather than starting empty.
            if (serializedRows == null)
            {
                throw new ArgumentNullException("serializedRows");
            }

            ColumnCount = serializedRows.ColumnCount;
            gridHeadings =
                new System.Collections.Generic.List<string>(serializedRows.GridHeadings);

            gridTypeNames =
                new System.Collections.Generic.List<string>(serializedRows.GridTypeNames);

            gridTypes.Clear();
            foreach (string typeName in serializedRows.GridTypeNetNames)
            {
                // Type.GetType returns null for a name it cannot resolve, so an entry in gridTypes
                // may be null.
                gridTypes.Add(Type.GetType(typeName));
            }

            ResultLimitReached = serializedRows.ResultLimitReached;
            unknownAssemblyTypes = new System.Collections.Generic.List<bool>(serializedRows.UnknownAssemblyTypes);

            foreach (SerializableDataGridRow row in serializedRows.GridRows)
            {
                // Each row is rebuilt against the restored types, so the types have to be loaded
                // before the rows.
                gridRows.Add(new DataGridRow(row, gridTypes));
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridRows"/> class.
        /// </summary>
        /// <param name="fieldCount">
        /// The field Count.
        /// </param>
        public DataGridRows(int fieldCount)
        {
            // Only the column count is set. Headings and types stay empty until FromDataReader
            // runs, so TypeHandlers would index past the end if called before that.
            ColumnCount = fieldCount;
        }
        #endregion Constructors

        #region Events (1)


        /// <summary>
        /// Occurs when rows are returned.
        /// </summary>
        [Category("Rows Returned")]
        [Description("Occurs when a batch of rows are returned.")]
        public event EventHandler<RowsReturnedEvent> RowsReturned
        {
            add { OnRowsReturned += value; }
            remove { OnRowsReturned -= value; }
        }

        #endregion Events

        #region Public Properties (11)

        /// <summary>
        /// Gets the number fields in a Row of Data.
        /// </summary>
        public int ColumnCount
        {
            get;
            private set;
        }

        int IDataGrid.ColumnCount
        {
            get
            {
                return ColumnCount;
            }
        }

        /// <summary>
        /// Gets the grid headings.
        /// </summary>
        public System.Collections.Generic.IList<string> GridHeadings
        {
            get
            {
                return gridHeadings;
            }
        }

        /// <summary>
        /// Gets grid type names.
        /// </summary>
        public System.Collections.Generic.IList<string> GridTypeNames
        {
            get
            {
                return gridTypeNames;
            }
        }

        /// <summary>
        /// Gets grid types.
        /// </summary>
        public System.Collections.Generic.IList<Type> GridTypes
        {
            get
            {
                return gridTypes;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether XML query plans should be returned from SQL Server
        /// instead of raw XML.
        /// </summary>
        public bool InterceptXmlPlans
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether or not the result set was returned using SET STATISTICS XML ON.
        /// </summary>
        public bool IsActualExecutionPlanResultSet
        {
            get
            {
                if (!InterceptXmlPlans)
                {
                    return false;
                }

                // A result set returned under SET STATISTICS XML ON is recognised by the names of
                // its first seven columns, which is why fewer than seven headings can never match.
                if (gridHeadings.Count < 7)
                {
                    return false;
                }

                return string.Equals(gridHeadings[0], "rows", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[1], "executes", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[2], "stmttext", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[3], "stmtid", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[4], "nodeid", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[5], "parent", StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(gridHeadings[6], "physicalop", StringComparison.OrdinalIgnoreCase);
            }
        }

        /// <summary>
        /// Gets a value indicating whether or not the result set returned from SQL Server was an XML result set.
        /// </summary>
        public bool IsXmlResultSet
        {
            get
            {
                if (gridHeadings.Count != 1 || gridTypes.Count != 1)
                {
                    return false;
                }

                // This column name and a string type together mark a FOR XML result returned by
                // SQL Server.
                return string.Equals(gridHeadings[0], "XML_F52E2B61-18A1-11d1-B105-00805F49916B", StringComparison.OrdinalIgnoreCase) &&
                       gridTypes[0] == typeof(System.String);
            }
        }

        /// <summary>
        /// Gets a value indicating whether or not a Max Rows limit has been reached in the current result set.
        /// </summary>
        public bool ResultLimitReached
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a count of rows in the grid.
        /// </summary>
        public int RowCount
        {
            get
            {
                return gridRows.Count;
            }
        }

        int IDataGrid.RowCount
        {
            get
            {
                return gridRows.Count;
            }
        }

        /// <summary>
        /// Gets the type handlers.
        /// </summary>
        public System.Collections.Generic.IList<ITypeHandler> TypeHandlers
        {
            get
            {
                System.Collections.Generic.List<ITypeHandler> typeHandlers = new System.Collections.Generic.List<ITypeHandler>(ColumnCount);
                // A new list of handlers is built on every access, one per column. It relies on
                // the headings, types and type names each holding at least ColumnCount entries.
                for (int c = 0; c < ColumnCount; c++)
                {
                    typeHandlers.Add(TypeHandlerFactory.Create(
                        gridTypes[c],
                        c,
                        gridHeadings[c],
                        gridTypeNames[c]));
                }

                return typeHandlers;
            }
        }

        /// <summary>
        /// Gets the unknown assembly types.
        /// </summary>
        public System.Collections.Generic.IList<bool> UnknownAssemblyTypes
        {
            get
            {
                return unknownAssemblyTypes;
            }
        }

        /// <summary>
        /// Gets the XML built from an intercepted XML result set.
        /// </summary>
        public string Xml
        {
            get
            {
                return xml;
            }

            private set
            {
                xml = value;
            }
        }

        #endregion Public Properties

        #region Indexers (1)

        /// <summary>
        /// Gets the row at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">Index of row to retrieve.</param>
        /// <returns>The row at <paramref name="index"/>.</returns>
        public DataGridRow this[int index]
        {
            get
            {
                return gridRows[index];
            }
        }

        #endregion Indexers

        #region Public Methods (9)

        /// <summary>
        /// Adds a new <see cref="DataGridRow"/> to the end of the collection.
        /// </summary>
        /// <param name="row">New row to be added.</param>
        public void Add(DataGridRow row)
        {
            gridRows.Add(row);
        }

        /// <summary>
        /// Constructs XML representing a result set using the contents of <paramref name="reader"/>.
        /// </summary>
        /// <param name="reader">Reader to pull result XML out of.</param>
        /// <returns><see cref="GridFillResult"/> indicating the reason filling was finished.</returns>
        public GridFillResult FromDataReader(SqlDataReader reader)
        {
            return FromDataReader(reader, 0, 0, false, false);
        }

        /// <summary>
        /// Constructs a result set using the contents of <paramref name="reader"/>.
        /// </summary>
        /// <param name="reader">Reader to pull result XML out of.</param>
        /// <param name="rowsReturnedEventBatchSize">Size in rows of a batch that raises an event when fetched.</param>
        /// <param name="maxRowsReturned">Maximum number of rows allowed on result output. 0 or negative value indicates no limit.</param>
        /// <param name="interceptXml">A value indicating whether XML result sets should be intercepted.</param>
        /// <param name="metadataOnly">A value indicating whether to return only the schema, not the actual data.</param>
        /// <returns><see cref="GridFillResult"/> indicating the reason filling was finished.</returns>
        public GridFillResult FromDataReader(
            SqlDataReader reader,
            int rowsReturnedEventBatchSize,
            int maxRowsReturned,
            bool interceptXml,
            bool metadataOnly)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            ColumnCount = reader.FieldCount;

            // Rows are not cleared here, so filling again from a new reader appends to any
            // existing rows. Headings and types are replaced.
            gridHeadings.Clear();
            gridTypes.Clear();
            gridTypeNames.Clear();

            for (int c = 0; c < reader.FieldCount; c++)
            {
                string name = reader.GetName(c);
                if (string.IsNullOrEmpty(name))
                {
                    // Untitled columns are numbered from 1 so the heading matches the position the
                    // user sees.
                    int colNum = c + 1;
                    name = string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.DataGridRows_UntitledColumn, colNum);
                }

                gridHeadings.Add(name);

                Type colType = reader.GetFieldType(c);
                // A missing field type falls back to byte[], which fits the raw-bytes reading in
                // AddRow.
                gridTypes.Add(colType != null ? reader.GetFieldType(c) : typeof(byte[]));
                gridTypeNames.Add(reader.GetDataTypeName(c));
            }

            // Execution plan result sets are still filled even when only metadata is requested, so
            // that the plan rows stay available.
            if (metadataOnly && !IsActualExecutionPlanResultSet)
            {
                return GridFillResult.MetadataRetrieved;
            }

            // A FOR XML result arrives as one string column split across several rows. The
            // fragments are joined in order and wrapped in a single root element, and no grid rows
            // are added.
            if (IsXmlResultSet && interceptXml)
            {
                System.Text.StringBuilder builder = new System.Text.StringBuilder();
                builder.Append("<ResultSet>");
                while (reader.Read())
                {
                    builder.Append(reader.GetString(0));
                }

                builder.Append("</ResultSet>");

                Xml = builder.ToString();
                return GridFillResult.GridFilled;
            }

            int rowCount = 0;

            // The limit is checked after the next Read succeeds, so ResultLimitReached is set only
            // when at least one row actually exists beyond the limit. A result with exactly the
            // maximum number of rows counts as filled.
            if (maxRowsReturned > 0)
            {
                while (reader.Read())
                {
                    if (rowCount >= maxRowsReturned)
                    {
                        ResultLimitReached = true;
                        return GridFillResult.MaximumReached;
                    }

                    rowCount = AddRow(reader, rowCount, rowsReturnedEventBatchSize);
                }
            }
            else
            {
                while (reader.Read())
                {
                    rowCount = AddRow(reader, rowCount, rowsReturnedEventBatchSize);
                }
            }

            return GridFillResult.GridFilled;
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return gridRows.GetEnumerator();
        }

        /// <summary>
        /// Required by <see cref="System.Collections.Generic.IEnumerable{T}"/> implementation.
        /// </summary>
        System.Collections.Generic.IEnumerator<IGridRow> System.Collections.Generic.IEnumerable<IGridRow>.GetEnumerator()
        {
            return gridRows.GetEnumerator();
        }

        /// <summary>
        /// Gets the grid heading.
        /// </summary>
        /// <param name="index">Index of grid heading to retrieve.</param>
        /// <returns>The grid heading at <paramref name="index"/>.</returns>
        public string GridHeading(int index)
        {
            return ValidIndex(index) ? gridHeadings[index] : string.Empty;
        }

        /// <summary>
        /// Gets the grid type.
        /// </summary>
        /// <param name="index">Index of grid type to retrieve.</param>
        /// <returns>Type of grid at <paramref name="index"/>.</returns>
        public Type GridType(int index)
        {
            return ValidIndex(index) ? gridTypes[index] : null;
        }

        /// <summary>
        /// Gets the grid type name.
        /// </summary>
        /// <param name="index">Index of grid type name to retrieve.</param>
        /// <returns>Type name of grid at <paramref name="index"/>.</returns>
        public string GridTypeName(int index)
        {
            return ValidIndex(index) ? gridTypeNames[index] : string.Empty;
        }

        /// <summary>
        /// Removes the entry of the collection at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">Indexto be removed.</param>
        public void Remove(int index)
        {
            gridRows.RemoveAt(index);
        }

        #endregion Public Methods

        #region Methods (5)

        // Private Methods (5)

        /// <summary>
        /// Adds a row.
        /// </summary>
        /// <param name="sdr">Reader to pull row from.</param>
        /// <param name="rowCount">Current count of processed rows.</param>
        /// <param name="rowsReturnedEventBatchSize">Size in rows of a batch that raises an event when fetched.</param>
        /// <returns>New total count of rows.</returns>
        private int AddRow(System.Data.IDataRecord sdr, int rowCount, int rowsReturnedEventBatchSize)
        {
            DataGridRow row = new DataGridRow(ColumnCount);
            for (int c = 0; c < ColumnCount; c++)
            {
                // The first row read decides, column by column, whether values come back as
                // objects or as raw bytes. Later rows reuse that decision from
                // unknownAssemblyTypes. The list is never cleared, so the decision also carries
                // over to any later fill on this instance.
                if (unknownAssemblyTypes.Count < ColumnCount)
                {
                    // First row, so gather the unknown assembly types.
                    try
                    {
                        row[c] = sdr.GetValue(c);
                        unknownAssemblyTypes.Add(false);
                    }
                    catch (System.IO.FileNotFoundException)
                    {
                        // Known system, but it's unknown as far as this app is concerned, just return binary.
                        unknownAssemblyTypes.Add(true);
                        // A call with a null buffer returns the total length of the field, which
                        // is then used to size the array for the real read. The cast limits a
                        // single value to int range.
                        long reallyLength = sdr.GetBytes(c, 0, null, 0, 0);
                        byte[] bytes = new byte[reallyLength];
                        sdr.GetBytes(c, 0, bytes, 0, (System.Int32)reallyLength);
                        row[c] = bytes;
                    }
                }
                else if (unknownAssemblyTypes[c])
                {
                    long reallyLength = sdr.GetBytes(c, 0, null, 0, 0);
                    byte[] bytes = new byte[reallyLength];
                    sdr.GetBytes(c, 0, bytes, 0, (System.Int32)reallyLength);
                    row[c] = bytes;
                }
                else
                {
                    row[c] = sdr.GetValue(c);
                }
            }

            gridRows.Add(row);
            rowCount++;

            // A progress event is raised on every full batch, for example at rows 500, 1000 and
            // 1500 for a batch size of 500. A final partial batch raises no event.
            if (rowsReturnedEventBatchSize > 0 && (rowCount % rowsReturnedEventBatchSize) == 0)
            {
                OnRowsReturned.Raise(this, new RowsReturnedEvent(rowCount));
            }

            return rowCount;
        }

        /// <summary>
        /// Checks if the supplied index is valid.
        /// </summary>
        /// <param name="index">Index to check against.</param>
        /// <returns>Whether or not the supplied index is valid.</returns>
        private bool ValidIndex(int index)
        {
            return index >= 0 && index < ColumnCount;
        }

        /// <summary>
        /// Writes contents to <paramref name="fileName"/> using CSV format, including headings.
        /// </summary>
        /// <param name="fileName">File to write contents to.</param>
        /// <param name="rowFormats">Row item properties used for special object formatting.</param>
        public void WriteToCsv(string fileName, CacheableRowItemProperties rowFormats)
        {
            WriteToCsv(fileName, true, rowFormats);
        }

        /// <summary>
        /// Writes contents to <paramref name="fileName"/> using CSV format, with or without headings.
        /// </summary>
        /// <param name="fileName">File to write contents to.</param>
        /// <param name="writeHeaders">Indicates whether to write headers or not.</param>
        /// <param name="rowFormats">Row item properties used for special object formatting.</param>
        public void WriteToCsv(string fileName, bool writeHeaders, CacheableRowItemProperties rowFormats)
        {
            using (System.IO.TextWriter sw = new System.IO.StreamWriter(fileName, false, System.Text.Encoding.UTF8))
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder(1024);

                if (writeHeaders)
                {
                    bool hasOne = false;
                    foreach (string columnName in gridHeadings)
                    {
                        if (hasOne)
                        {
                            sb.Append(",");
                        }

                        hasOne = true;

                        // If the string being added has a comma in it, this will create an incorrectly parsed CSV.  Need
                        // to surround the data with double quotes.
                        if (columnName.Contains(",") || columnName.Contains("\"") || columnName.Contains("\n") || columnName.Contains("\r"))
                        {
                            sb.Append("\"");
                            sb.Append(columnName.Replace("\"", "\"\""));
                            sb.Append("\"");
                        }
                        else
                        {
                            sb.Append(columnName);
                        }
                    }

                    sw.WriteLine(sb.ToString());
                    sb.Length = 0;
                }

                foreach (DataGridRow gr in gridRows)
                {
                    bool hasOne = false;
                    for (int c = 0; c < gr.Count; c++)
                    {
                        // Values are formatted with the same row formats and SQL type name used by
                        // the grid, so the export matches what is displayed.
                        string formattedValue = ObjectFormatter.GetFormattedString(gr[c], rowFormats, gridTypeNames[c]);
                        if (hasOne)
                        {
                            sb.Append(",");
                        }

                        hasOne = true;

                        // If the string being added has a comma in it, this will create an incorrectly parsed CSV.  Need
                        // to surround the data with double quotes.
                        if (formattedValue.Contains(",") || formattedValue.Contains("\"") || formattedValue.Contains("\n") || formattedValue.Contains("\r"))
                        {
                            sb.Append("\"");
                            sb.Append(formattedValue.Replace("\"", "\"\""));
                            sb.Append("\"");
                        }
                        else
                        {
                            sb.Append(formattedValue);
                        }
                    }

                    sw.WriteLine(sb.ToString());
                    sb.Length = 0;
                }
            }
        }

        /// <summary>
        /// Writes contents to <paramref name="fileName"/> using HTML format, with or without headings.
        /// </summary>
        /// <param name="fileName">File to write contents to.</param>
        /// <param name="writeHeaders">Indicates whether to write headers or not.</param>
        /// <param name="options"><see cref="PrintOptions"/> specifying formatting options.</param>
        /// <exception cref="ArgumentNullException"><paramref name="options"/> must not be null.</exception>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "False positive")]
        public void WriteToHtml(string fileName, bool writeHeaders, PrintOptions options)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            CacheableRowItemProperties rowFormats = options.RowItemFormats;

            using (System.IO.TextWriter sw = new System.IO.StreamWriter(fileName, false, System.Text.Encoding.UTF8))
            {
                sw.WriteLine("<html>");
                sw.WriteLine("<style>");
                sw.WriteLine("BODY");
                sw.WriteLine("{");
                sw.WriteLine("    FONT-FAMILY: " + options.FontToUse.FontFamily.Name);
                sw.WriteLine("}");
                sw.WriteLine(".row00");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.DataColors1.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.DataColors1.BackColor0));
                sw.WriteLine("}");
                sw.WriteLine(".row01");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.DataColors1.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.DataColors1.BackColor1));
                sw.WriteLine("}");
                sw.WriteLine(".row10");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.DataColors2.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.DataColors2.BackColor0));
                sw.WriteLine("}");
                sw.WriteLine(".row11");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.DataColors2.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.DataColors2.BackColor1));
                sw.WriteLine("}");
                sw.WriteLine(".head0");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.HeaderColors.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.HeaderColors.BackColor0));
                sw.WriteLine("}");
                sw.WriteLine(".head1");
                sw.WriteLine("{");
                sw.WriteLine("    PADDING-RIGHT: 4px;");
                sw.WriteLine("    PADDING-LEFT: 4px;");
                sw.WriteLine("    FONT-SIZE: smaller;");
                sw.WriteLine("    COLOR: " + ColorTranslator.ToHtml(options.HeaderColors.ForeColor) + ";");
                sw.WriteLine("    BACKGROUND-COLOR: " + ColorTranslator.ToHtml(options.HeaderColors.BackColor1));
                sw.WriteLine("}");
                sw.WriteLine("</style>");
                sw.WriteLine("<body bgcolor=FFFFFF>");
                sw.WriteLine("<table>");

                System.Text.StringBuilder sb = new System.Text.StringBuilder(1024);

                int rowColIndex = 0;
                int evenOddIndex = 0;

                if (writeHeaders)
                {
                    sb.Append("<tr>");
                    foreach (string columnName in gridHeadings)
                    {
                        sb.Append("<th class=head" + evenOddIndex.ToString(System.Globalization.CultureInfo.InvariantCulture) + ">");
                        // Only angle brackets are escaped in headings and cell text.
                        sb.Append(columnName.Replace(">", "&gt;").Replace("<", "&lt;"));
                        sb.Append("</th>");

                        evenOddIndex++;
                        evenOddIndex %= 2;
                    }

                    sb.Append("</tr>");

                    sw.WriteLine(sb.ToString());
                    sb.Length = 0;
                }

                foreach (DataGridRow gr in gridRows)
                {
                    // Cell shading alternates by column within a row, and row shading alternates
                    // by row. The class name joins the two, for example row01 for an even row and
                    // an odd column.
                    evenOddIndex = 0;
                    sb.Append("<tr>");
                    for (int c = 0; c < gr.Count; c++)
                    {
                        string formattedValue = ObjectFormatter.GetFormattedString(gr[c], rowFormats, gridTypeNames[c]);

                        sb.Append("<td class=row" + rowColIndex.ToString(System.Globalization.CultureInfo.InvariantCulture) +
                                  evenOddIndex.ToString(System.Globalization.CultureInfo.InvariantCulture) + ">");
                        sb.Append(formattedValue.Replace(">", "&gt;").Replace("<", "&lt;"));
                        sb.Append("</td>");

                        evenOddIndex++;
                        evenOddIndex %= 2;
                    }

                    sb.Append("</tr>");

                    sw.WriteLine(sb.ToString());
                    sb.Length = 0;

                    rowColIndex++;
                    rowColIndex %= 2;
                }

                sw.WriteLine("</table>");
                sw.WriteLine("</body>");
                sw.WriteLine("</html>");
            }
        }

        private string GetFormattedString(object cellData, int columnIndex)
        {
            // This depends on printOptions having been set by PreparePrint, so it can only be used
            // during a print or preview.
            return ObjectFormatter.GetFormattedString(cellData, printOptions.RowItemFormats, gridTypeNames[columnIndex]);
        }

        /// <summary>
        /// Cleans up pieces after printing.
        /// </summary>
        /// <param name="printDoc">Document that was printed or previewed.</param>
        /// <exception cref="ArgumentNullException"><paramref name="printDoc"/> must not be null.</exception>
        public void EndPrint(PrintDocument printDoc)
        {
            if (printDoc == null)
            {
                throw new ArgumentNullException("printDoc");
            }

            printDoc.PrintPage -= PrintDocPrintPage;
        }

        /// <summary>
        /// Prints using the specified printoptions.
        /// </summary>
        /// <param name="printDoc">Document to be printed.</param>
        /// <param name="printOpts">The print Options.</param>
        /// <exception cref="ArgumentNullException"><paramref name="printDoc"/> must not be null.</exception>
        public void Print(PrintDocument printDoc, PrintOptions printOpts)
        {
            if (printDoc == null)
            {
                throw new ArgumentNullException("printDoc");
            }

            // The page handler is attached just for this call and detached afterwards. Because
            // Print is synchronous, all pages are generated before EndPrint removes the handler.
            PreparePrint(printDoc, printOpts);
            printDoc.Print();
            EndPrint(printDoc);
        }

        /// <summary>
        /// Launches the print preview dialog for the document.
        /// </summary>
        /// <param name="printDoc">Document to be previewed.</param>
        /// <param name="printPreviewDialog">Preview dialog that shows <paramref name="printDoc" /> and other contents of the collection.</param>
        /// <param name="printOpts">The print Options.</param>
        /// <exception cref="ArgumentNullException"><paramref name="printPreviewDialog" /> must not be null.</exception>
        public void PrintPreview(PrintDocument printDoc, System.Windows.Forms.PrintPreviewDialog printPreviewDialog, PrintOptions printOpts)
        {
            if (printPreviewDialog == null)
            {
                throw new ArgumentNullException("printPreviewDialog");
            }

            // The document is attached before the handler is added, and the modal dialog renders
            // all pages before EndPrint detaches the handler.
            printPreviewDialog.Document = printDoc;
            PreparePrint(printDoc, printOpts);
            printPreviewDialog.ShowDialog();
            EndPrint(printDoc);
        }

        /// <summary>
        /// Prepares for the printing of the document.
        /// </summary>
        /// <param name="printDoc">Document that will be printed.</param>
        /// <param name="printOpts">The print Options.</param>
        private void PreparePrint(PrintDocument printDoc, PrintOptions printOpts)
        {
            printOptions = printOpts;
            // Column widths are recomputed from the current rows for every print job. If rows
            // change between jobs, the next job picks up the new widths.
            ResetPrintState();

            printDoc.DocumentName = "SQL Everywhere Data Grid";
            printDoc.PrintPage += PrintDocPrintPage;
        }

        /// <summary>
        /// Handles the PrintPage event of the printDoc control or preview document, if being previewed.
        /// Prints the current page of the document.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">Data associated with the event.</param>
        private void PrintDocPrintPage(object sender, PrintPageEventArgs e)
        {
            if (printOptions.FitToWidth)
            {
                // The scale is computed once per print job, because the font it produces is what
                // every later page measures with. ResetPrintState clears the flag when the job
                // finishes or a new one starts.
                if (!printState.PrintScaleCalculated)
                {
                    int totalWidth = 0;
                    for (int i = 0; i < gridHeadings.Count; i++)
                    {
                        // Widths are measured on a string of 'X' with one per character of the
                        // widest sampled value, so every column is sized for a wide glyph rather
                        // than for its actual text.
                        string mString = new string('X', printState.ColumnWidths[i]);
                        SizeF size = e.Graphics.MeasureString(mString, printOptions.FontToUse);
                        totalWidth += (System.Int32)(size.Width + printOptions.CellPadding * 2);
                    }

                    // Scales the font by the ratio of the printable width to the measured total
                    // width, minus a small margin. For example, a 10pt font whose columns measure
                    // 1300 units on a 650-unit margin becomes 10 * 650 / 1300 - 0.2 = 4.8pt. The
                    // result replaces FontToUse on the shared print options, so the smaller font
                    // stays in effect after printing ends.
                    printOptions.FontToUse = new Font(printOptions.FontToUse.FontFamily, printOptions.FontToUse.Size * e.MarginBounds.Width / totalWidth - 0.2f);
                    printState.PrintScaleCalculated = true;
                }
            }

            int startX = printState.NextPageStartX;
            printState.CurrentLine = printState.NextPageStartY;

            // The header row is drawn at the top margin of every page, starting from the same
            // column as the data on that page. Data rows then begin directly below it.
            int currentY = PrintRow(gridHeadings, e, printOptions, printOptions.HeaderColors, printOptions.LineColor, e.MarginBounds.Top, startX) + e.MarginBounds.Top;

            e.HasMorePages = printState.CurrentLine < gridRows.Count || printState.NextPageStartX > 0;
            System.Collections.Generic.List<string> printData = new System.Collections.Generic.List<string>();
            while (currentY < e.MarginBounds.Bottom && printState.CurrentLine < gridRows.Count)
            {
                printData.Clear();
                DataGridRow rowData = gridRows[printState.CurrentLine];

                printData.AddRange(rowData.Select(this.GetFormattedString));

                // Row colours alternate by absolute row index, so a row keeps the same colour on
                // every horizontal page.
                CellColorGroup colorData = printState.CurrentLine % 2 == 0 ? printOptions.DataColors1 : printOptions.DataColors2;

                currentY += PrintRow(printData, e, printOptions, colorData, printOptions.LineColor, currentY, startX);
                // The last page is reached only when the final row has been drawn and no column
                // spilled to the right. Otherwise another page is requested for the remaining rows
                // or columns.
                if (printState.CurrentLine >= (gridRows.Count - 1) && printState.NextPageStartX == 0)
                {
                    e.HasMorePages = false;
                }

                printState.CurrentLine++;
            }

            // If columns overflowed to the right, the next page redraws the same rows starting at
            // the first column that did not fit. Only once every column of a row band has been
            // printed does the row cursor move on to the next band.
            if (printState.NextPageStartX > 0)
            {
                printState.CurrentLine = printState.NextPageStartY;
            }
            else
            {
                printState.NextPageStartY = printState.CurrentLine;
            }

            // Resetting at the end lets the same document be printed or previewed again from the
            // first page.
            if (!e.HasMorePages)
            {
                ResetPrintState();
            }
        }

        /// <summary>
        /// Prints a single row.
        /// </summary>
        /// <param name="printData">Data about a single row to be printed.</param>
        /// <param name="e">Data associated with the event.</param>
        /// <param name="printOpts">The print Options.</param>
        /// <param name="colors">Colors to be utilized by the print.</param>
        /// <param name="lineColor">Color of the lines.</param>
        /// <param name="currentY">Current line to be printed.</param>
        /// <param name="startX">The start X.</param>
        /// <returns>
        /// Position printed so far.
        /// </returns>
        private int PrintRow(System.Collections.Generic.ICollection<string> printData, PrintPageEventArgs e, PrintOptions printOpts, CellColorGroup colors, Color lineColor, int currentY, int startX)
        {
            int currentX = e.MarginBounds.Left;
            int rowHeight = 0;
            int colIndex = 0;

            // Row height is the tallest measured cell plus top and bottom padding, measured across
            // all columns, including columns that will appear on a later page.
            for (int i = 0; i < printData.Count; i++)
            {
                string mString = new string('X', printState.ColumnWidths[colIndex]);
                SizeF size = e.Graphics.MeasureString(mString, printOpts.FontToUse);
                if (size.Height + printOpts.CellPadding * 2 > rowHeight)
                {
                    rowHeight = (System.Int32)size.Height + printOpts.CellPadding * 2;
                }

                colIndex++;
            }

            colIndex = 0;

            // Cleared for each row, so it ends up holding the first overflowing column of the last
            // row drawn. Every row uses the same widths, so every row overflows at the same
            // column.
            printState.NextPageStartX = 0;
            foreach (string str in printData)
            {
                if (colIndex >= startX)
                {
                    string mString = new string('X', printState.ColumnWidths[colIndex]);
                    SizeF size = e.Graphics.MeasureString(mString, printOpts.FontToUse);

                    // The first column on a page is always drawn even if it is wider than the
                    // margins, and it is then clipped to the page width. Without this a column
                    // wider than the page would never be printed and paging would never end.
                    if (currentX + (size.Width + printOpts.CellPadding * 2) <= e.MarginBounds.Right || currentX == e.MarginBounds.Left)
                    {
                        if (currentX == e.MarginBounds.Left)
                        {
                            if (currentX + (size.Width + printOpts.CellPadding * 2) > e.MarginBounds.Right)
                            {
                                size.Width = e.MarginBounds.Width;
                            }
                        }

                        using (SolidBrush lineBrush = new SolidBrush(colIndex % 2 == 0 ? colors.BackColor0 : colors.BackColor1))
                        {
                            e.Graphics.FillRectangle(lineBrush, currentX, currentY, size.Width + printOpts.CellPadding * 2, rowHeight);
                        }

                        using (Pen outline = new Pen(lineColor, 0.5f))
                        {
                            e.Graphics.DrawRectangle(outline, currentX, currentY, size.Width + printOpts.CellPadding * 2, rowHeight);
                        }

                        using (StringFormat strFormat = new StringFormat())
                        {
                            strFormat.Trimming = StringTrimming.EllipsisCharacter;
                            strFormat.FormatFlags = StringFormatFlags.NoWrap;

                            using (SolidBrush textBrush = new SolidBrush(colors.ForeColor))
                            {
                                e.Graphics.DrawString(str, printOpts.FontToUse, textBrush, new RectangleF(currentX + printOpts.CellPadding, currentY + printOpts.CellPadding, size.Width + printOpts.CellPadding * 2, rowHeight), strFormat);
                            }
                        }
                    }
                    else
                    {
                        if (printState.NextPageStartX == 0)
                        {
                            printState.NextPageStartX = colIndex;
                        }
                    }

                    // The X position advances for skipped overflow cells as well, so every cell
                    // after the first overflow also fails the fit test.
                    currentX += (System.Int32)size.Width + printOpts.CellPadding * 2;
                }

                colIndex++;
            }

            return rowHeight;
        }

        /// <summary>
        /// Resets the state of the print.
        /// </summary>
        private void ResetPrintState()
        {
            printState = new PrintState();
            foreach (string s in gridHeadings)
            {
                printState.ColumnWidths.Add(s.Length);
            }

            int rowsProcessed = 0;
            foreach (DataGridRow gr in gridRows)
            {
                int colIndex = 0;
                for (int i = 0; i < gr.Count; i++)
                {
                    string fString = GetFormattedString(gr[i], i);

                    if (fString.Length > printState.ColumnWidths[colIndex])
                    {
                        printState.ColumnWidths[colIndex] = fString.Length;
                    }

                    colIndex++;
                }

                rowsProcessed++;

                // Column widths are sampled from the headings and at most the first 100 rows only,
                // so a longer value further down the grid is drawn truncated with an ellipsis
                // instead of widening its column.
                if (rowsProcessed >= 100)
                {
                    return;
                }
            }
        }

        #endregion Methods
    }
}
