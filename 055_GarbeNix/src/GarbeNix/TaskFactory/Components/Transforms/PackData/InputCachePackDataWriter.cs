/*
 * Packs cached input rows into a single output value by rendering a DotLiquid template.
 * StartWriter parses the template, and Write needs that parsed template, so StartWriter must run
 * first. Write exposes every cached DataTable as a TableDrop whose values are escaped for JSON or
 * XML, or left as they are. It then adds one buffer row, copies the parent table's first row into
 * it and stores the rendered text in the packed column.
 */
using System;
using GarbeNix.TaskFactory.Components.CacheWriters;
using DotLiquid;
using DotLiquid.Exceptions;
using Newtonsoft.Json;
using System.Xml;
using System.Security;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Converters;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using System.Globalization;
using System.Data;
using System.Collections.Generic;
using InputCaching;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    public class InputCachePackDataWriter : IInputCacheWriter
    {
        internal readonly string bufferTableName;
        internal readonly string packTemplate;
        internal readonly int packedColumnIndex;
        internal readonly int outputId;
        readonly PackedDataFormatEnum _packFormat;
        internal Template template;

        /// <summary>
        /// Defaults to the Delimited format, where values reach the template unescaped.
        /// </summary>
        public InputCachePackDataWriter(string topLevelInputName, string packTemplateValue, int packedColumnBufferIndex, int outputId) : this(topLevelInputName, packTemplateValue, packedColumnBufferIndex, outputId, PackedDataFormatEnum.Delimited) { }

        public InputCachePackDataWriter(string topLevelInputName, string packTemplateValue, int packedColumnBufferIndex, int outputId, PackedDataFormatEnum format)
        {
            // Empty template text is rejected as well as null.
            if (string.IsNullOrEmpty(packTemplateValue))
                throw new ArgumentNullException("packTemplateValue");

            bufferTableName = topLevelInputName;
            packTemplate = packTemplateValue;
            packedColumnIndex = packedColumnBufferIndex;
            this.outputId = outputId;
            _packFormat = format;
        }
        
        public void StartWriter()
        {
            try
            {
                // Parsing happens once here and is reused by every Write call; a DotLiquid
                // SyntaxException is rewrapped with a hint about curly braces.
                template = Template.Parse(packTemplate);
            }
            catch (SyntaxException sex)
            {
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "There was an error in the pack template. Please check the syntax for extra or missing curly braces. The error thrown was '{0}': ", sex.Message));
            }
            if (template == null)
                throw new Exception("Could not parse packed template");
        }

        public void Write(IInputCacheDataProvider provider)
        {
            if (provider == null)
                throw new ArgumentNullException("provider");


            DotLiquid.Hash h = new DotLiquid.Hash();
            foreach (var t in provider.GetBufferCache().Tables)
            {
                var tbl = (DataTable)t;
                // Spaces are dropped from table names so the template can reach them as plain
                // variables; a table named Order Lines is referred to as OrderLines.
                h.Add(tbl.TableName.Replace(" ", ""), new TableDrop(tbl, _packFormat));
            }

            var result = template.Render(h);

            var buffer = provider.BufferWrapper;
            buffer.AddRow();
            // Only the first row of the table named by the top-level input supplies the non-packed
            // output values.
            var cacheTable = provider.GetBufferCache().Tables[bufferTableName];
            var parentRow = cacheTable.Rows[0];
            foreach (DataColumn c in cacheTable.Columns)
            {
                if (parentRow[c.Ordinal] == DBNull.Value)
                    buffer.SetNull(Convert.ToInt32(c.Caption));
                else
                    buffer[Convert.ToInt32(c.Caption)] = parentRow[c.Ordinal];
            }

            // Written last, so the rendered text replaces anything the copy loop may have put at
            // this index.
            buffer[packedColumnIndex] = result;
        }
        public void FinishWriter()
        {
        }
    }
}

namespace InputCaching
{
    class TableDrop : Drop 
    {
        readonly DataTable _table;
        readonly PackedDataFormatEnum _dataFormat;
        public TableDrop(DataTable table, PackedDataFormatEnum format)
        {
            _table = table;
            _dataFormat = format;
        }

        /// <summary>
        /// Builds a new list on every access, giving templates one RowDrop per table row to loop
        /// over.
        /// </summary>
        public List<RowDrop> Rows
        {
            get
            {
                List<RowDrop> l = new List<RowDrop>();
                foreach (DataRow r in _table.Rows)
                    l.Add(new RowDrop(r, _dataFormat));
                return l;
            }
        }

        /// <summary>
        /// Resolves a template member name to a column of the first row; an unknown column and
        /// DBNull both render as nothing.
        /// </summary>
        public override object BeforeMethod(string method)
        {
            if (!_table.Columns.Contains(method)) return null;
            if (_table.Rows[0][method] != DBNull.Value)
                return EscapeData(_table.Rows[0][method].ToString());
            else
                return null;
        }
        
        private string EscapeData(string value)
        {
            switch (_dataFormat)
            {
                case PackedDataFormatEnum.Json:
                    // JsonConvert.ToString returns a quoted JSON string, and its first and last
                    // characters, the quotes, are cut off so the template supplies its own; the
                    // value say "hi" comes back as say \"hi\".
                    var str = JsonConvert.ToString(value);
                    return str.Substring(1,str.Length-2);
                case PackedDataFormatEnum.Xml:
                    // SecurityElement.Escape replaces <, >, &, the double quote and the apostrophe
                    // with XML entities, so a<b becomes a&lt;b.
                    return SecurityElement.Escape(value);
                default:
                    return value;
            }
        }
    }


    class RowDrop : Drop
    {
        readonly DataRow _row;
        readonly PackedDataFormatEnum _dataFormat;
        public RowDrop(DataRow row, PackedDataFormatEnum format)
        {
            _row = row;
            _dataFormat = format;
        }
        public override object BeforeMethod(string method)
        {
            if (!_row.Table.Columns.Contains(method)) return null;
            if (_row[method] == DBNull.Value)
                return null;
            else
                return EscapeData(_row[method].ToString());
        }

        private string EscapeData(string value)
        {
            switch (_dataFormat)
            {
                case PackedDataFormatEnum.Json:
                    // Unlike the table-level version, the JSON value keeps its surrounding quotes,
                    // so row templates place it without adding quotes of their own.
                    return JsonConvert.ToString(value);
                case PackedDataFormatEnum.Xml:
                    return SecurityElement.Escape(value);
                default:
                    return value;
            }
        }
    }
}
