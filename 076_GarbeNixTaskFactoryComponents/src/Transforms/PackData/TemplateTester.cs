/*
 * Builds an in-memory DataSet that mirrors the inputs' columns and their parent/child mappings,
 * fills it with typed sample rows, and renders a DotLiquid template against it so the template's
 * output can be previewed. The constructor runs the two steps in order: BuildBufferCache makes one
 * DataTable per input plus one DataRelation per child input, then FillWithData adds one sample row
 * per table, or two for tables that are the child in a relation. BuildTestTemplate exposes each
 * table to the template as a DataTableDrop. DataTableDrop offers a Rows list and returns the first
 * row's value for any other name that matches a column.
 */
using DotLiquid;
using GarbeNix.TaskFactory.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    /// <summary>
    /// Object used to generate the sample output for the template
    /// </summary>
    public class TemplateTester
    {
        private readonly DataSet _bufferCache;
        /// <summary>
        /// FillWithData fills and returns the DataSet it is given, so this refers to the same
        /// object as _bufferCache.
        /// </summary>
        private readonly DataSet _testDataSet;
        /// <summary>
        /// Maps each input column's LineageID to "InputName.ColumnName"; it is filled during
        /// construction, and a LineageID repeated across inputs makes Dictionary.Add throw.
        /// </summary>
        private Dictionary<int, string> _columnLineageIds = new Dictionary<int, string>();
        
        public TemplateTester(Collection<Input> inputs, Collection<InputMapping> mappings)
        {
            if (inputs == null) throw new ArgumentNullException("inputs");
            if (mappings == null) throw new ArgumentNullException("mappings");

            // The schema and relations must exist before FillWithData runs, because the number of
            // rows it adds depends on ParentRelations.
            _bufferCache = BuildBufferCache(inputs, mappings);
            _testDataSet = FillWithData(_bufferCache);
        }

        public string BuildTestTemplate(string template)
        {
            Template packTemplate;

            try
            {
                packTemplate = Template.Parse(template);
            }
            catch (DotLiquid.Exceptions.SyntaxException e)
            {
                // Template.Parse reports malformed tags as a SyntaxException, which is rethrown as
                // a plain Exception carrying the parser's message.
                throw new Exception(String.Format("There was an error in the pack template. Please check the syntax for extra or missing curly braces. The error thrown was '{0}': ", e.Message));
            }

            if (packTemplate == null) throw new Exception("Could not parse packed template");
           
            var parms = new DotLiquid.Hash();

            foreach (DataTable dt in _testDataSet.Tables)
            {
                // Spaces are stripped so each table can be named in Liquid, e.g. input "Order
                // Lines" becomes the variable OrderLines.
                parms.Add(dt.TableName.Replace(" ", ""), new DataTableDrop(dt));
            }

            return packTemplate.Render(parms);
        }

        /// <summary>
        /// Gets data into the buffer cache. 
        /// </summary>
        /// <returns></returns>
        internal DataSet FillWithData(DataSet bufferCache)
        {
            foreach (DataTable dt in bufferCache.Tables)
            {
                // Child tables get two rows so the preview shows more than one row; constraints
                // are off, so neither row has to match a parent key.
                int numberOfRowsToAdd = dt.ParentRelations.Count > 0 ? 2 : 1;

                for (int iteration = 0; iteration < numberOfRowsToAdd; iteration++)
                {
                    DataRow newDataRow = dt.NewRow();

                    foreach (DataColumn col in dt.Columns)
                    {
                        // The iteration index is passed so the two rows of a child table get
                        // different values.
                        newDataRow[col.ColumnName] = GetData(col, iteration);
                    }

                    dt.Rows.Add(newDataRow);
                }
            }

            return bufferCache;
        }

        /// <summary>
        /// Gets a typed sample value
        /// </summary>
        /// <param name="dc"></param>
        /// <param name="iteration"></param>
        /// <returns></returns>
        internal object GetData(DataColumn dc, int iteration)
        {
            // Switches on the short CLR type name. Numeric samples are the type's maximum minus
            // the iteration, e.g. Int32 gives 2147483647 for row 0 and 2147483646 for row 1; for
            // Int16, SByte and UInt16 the subtraction promotes the result to int.
            switch (dc.DataType.Name)
            {
                case "Boolean":
                    return "true";

                case "Byte":
                    return 1;

                case "Char":
                    return "c";

                case "DateTime":
                    return DateTime.Now.AddDays(iteration);
      
                case "DateTimeOffset":
                    // Starts from DateTimeOffset.MinValue, so adding days stays in range.
                    var dtOffset = DateTimeOffset.MinValue;
                    return dtOffset.AddDays(iteration);

                case "Decimal":
                    return Decimal.MaxValue - iteration;

                case "Double":
                    return Double.MaxValue - iteration;

                case "Guid":
                    return Guid.NewGuid().ToString();

                case "Int16":
                    return Int16.MaxValue - iteration;

                case "Int32":
                    return Int32.MaxValue - iteration;

                case "Int64":
                    return Int64.MaxValue - iteration;

                case "SByte":
                    return SByte.MaxValue - iteration;

                case "Single":
                    return Single.MaxValue - iteration;

                case "String":
                    return String.Format("{0} {1}", dc.ColumnName, iteration);

                case "TimeSpan":
                    // TimeSpan returns the same value for every row.
                    return TimeSpan.MaxValue;

                case "UInt16":
                    return UInt16.MaxValue - iteration;

                case "UInt32":
                    return UInt32.MaxValue - iteration;

                case "UInt64":
                    // Casting iteration to ulong lets the subtraction compile; iteration is only 0
                    // or 1 here, so it never wraps.
                    return UInt64.MaxValue - unchecked((ulong)iteration);

                case "Byte[]":
                    return System.Text.Encoding.UTF8.GetBytes("Bytes");

                // Types not listed get an empty string.
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Builds the entire buffer cache. 
        /// </summary>
        /// <returns></returns>
        internal DataSet BuildBufferCache(Collection<Input> inputs, Collection<InputMapping> mappings)
        {
            // Keyed by child input name; each entry holds (parent "Table.Column", child
            // "Table.Column") pairs.
            DataSet bufferCache = new DataSet();
            Dictionary<string, List<Tuple<string, string>>> relationMappings = new Dictionary<string, List<Tuple<string, string>>>();

            foreach (Input input in inputs)
            {
                foreach (InputColumn ic in input.InputColumns)
                {
                    _columnLineageIds.Add(ic.LineageID, String.Format("{0}.{1}", input.Name, ic.Name));
                }
            }

            foreach (Input inputInfo in inputs)
            {
                DataTable tableSchema = new DataTable(inputInfo.Name);
                // A second input with the same name makes this Add throw, as would
                // DataSet.Tables.Add.
                relationMappings.Add(inputInfo.Name, new List<Tuple<string, string>>());

                foreach (InputColumn column in inputInfo.InputColumns)
                {
                    bool wasCoerced = false;

                    // Column types come from the Common conversion helpers, and every column
                    // allows nulls.
                    tableSchema.Columns.Add(column.Name,
                        Common.BufferTypeToDataRecordType(Common.ConvertBufferDataTypeToFitManaged(column.DataType, ref wasCoerced)))
                        .AllowDBNull = true;
                }

                // Only mappings where this input is the child add pairs, e.g. ("Orders.Id",
                // "Lines.OrderId").
                foreach (InputMapping mapping in mappings.Where(x => x.ChildName == inputInfo.Name))
                {
                    foreach (InputColumnMapping mappings1 in mapping.MappingsList)
                    {
                        relationMappings[inputInfo.Name].Add(
                            new Tuple<string, string>(
                                string.Format(CultureInfo.InvariantCulture, "{0}.{1}", mapping.ParentName, mappings1.FirstColumn.Name),
                                string.Format(CultureInfo.InvariantCulture, "{0}.{1}", mapping.ChildName, mappings1.SecondColumn.Name)));                }
                }

                bufferCache.Tables.Add(tableSchema);
            }

            // DataRelation adds unique and foreign-key constraints by default; disabling
            // enforcement lets the generated sample rows break them.
            bufferCache.EnforceConstraints = false;

            foreach (KeyValuePair<string, List<Tuple<string, string>>> pair in relationMappings)
            {
                // Inputs with no mappings get no relation.
                if (pair.Value.Count > 0)
                {
                    List<DataColumn> parentColumns = new List<DataColumn>();
                    List<DataColumn> childColumns = new List<DataColumn>();

                    foreach (Tuple<string, string> tuple in pair.Value)
                    {
                        parentColumns.Add(GetDataColumn(tuple.Item1, bufferCache));
                        childColumns.Add(GetDataColumn(tuple.Item2, bufferCache));
                    }
                  
                    // One relation is built per child, so all of a child's pairs must name columns
                    // from one parent table; DataRelation needs every parent column in one table.
                    var parentTableName = parentColumns[0].Table.TableName;

                    // Relation name is "Parent_Child", e.g. "Orders_Lines".
                    DataRelation relation = new DataRelation(
                        String.Format(CultureInfo.InvariantCulture, "{0}_{1}", parentTableName, pair.Key),
                        parentColumns.ToArray(),
                        childColumns.ToArray());

                    bufferCache.Relations.Add(relation);
                }
            }

            return bufferCache;
        }

        private DataColumn GetDataColumn(string columnName, DataSet bufferCache)
        {
            string tableName;
            string bufferColumnName;

            ParseSourceMapping(columnName, out tableName, out bufferColumnName);

            // The DataSet and column collection indexers return null for names they do not hold.
            return bufferCache.Tables[tableName].Columns[bufferColumnName];
        }

        internal void ParseSourceMapping(string sourceMapping, out string input, out string column)
        {
            // Split gives parts, not periods, so fewer than two parts means no period at all.
            int periodCount = sourceMapping.Split('.').Length;

            if (periodCount < 2)
            {
                throw new ArgumentException("The sourceMapping value is not in the correct format. It should be formatted as InputName.ColumnName", "sourceMapping");
            }

            // Splits at the first period only, so "Orders.Line.Id" gives input "Orders" and column
            // "Line.Id"; input names therefore cannot contain a period.
            int indexOf = sourceMapping.IndexOf('.');
            input = sourceMapping.Substring(0, indexOf);
            column = sourceMapping.Substring(indexOf + 1);
        }
    }
    /// <summary>
    /// This class is used with DotLiquid to parse out the template
    /// </summary>
    internal class DataTableDrop : Drop
    {
        private readonly DataTable _dt;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataTableDrop"/> class.
        /// </summary>
        /// <param name="dt">The dt.</param>
        public DataTableDrop(DataTable dt)
        {
            _dt = dt;
        }

        /// <summary>
        /// Builds a new list of row wrappers on every read.
        /// </summary>
        public List<DataRowDrop> Rows
        {
            get
            {
                List<DataRowDrop> rows = new List<DataRowDrop>();

                foreach (DataRow dr in _dt.Rows)
                {
                    rows.Add(new DataRowDrop(dr));
                }

                return rows;
            }
        }

        /// <param name="method">The method.</param>
        /// <returns></returns>
        public override object BeforeMethod(string method)
        {
            // DotLiquid calls this for names that are not members of the drop; a column name
            // returns the first row's value as text. FillWithData always adds at least one row, so
            // Rows[0] exists.
            if (_dt.Columns.Contains(method))
            {
                return _dt.Rows[0][method].ToString();
            }

            return String.Empty;
        }
    }
}
