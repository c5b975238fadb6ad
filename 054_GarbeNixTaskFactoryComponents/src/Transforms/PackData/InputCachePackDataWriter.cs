/*
 * Builds one packed text value for each group of cached input rows with a DotLiquid template, and
 * writes it into a new output buffer row along with the columns of the top-level row. StartWriter
 * parses the template and must run before Write, which uses the parsed template. Write wraps each
 * cached DataTable in a DataTableDrop keyed by its table name. Through that drop a template reads
 * the first row's columns directly and every row through Rows as DataRowDrops. Both drops escape
 * values for the chosen format: JSON string escaping, XML escaping, or the raw text for Delimited.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using DotLiquid;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using DotLiquid.Exceptions;
using System.Xml.Xsl;
using System.Data;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    public class InputCachePackDataWriter: IInputCacheWriter
    {
        #region Private Variables
        internal readonly string _topLevelInputName;
        internal readonly string _packTemplateValue;
        /// <summary>
        /// Buffer column index that receives the rendered text in Write.
        /// </summary>
        internal readonly int _packedColumnBufferIndex;
        internal readonly int _outputId;
        private readonly PackedDataFormatEnum _format;
        /// <summary>
        /// Null until StartWriter parses _packTemplateValue.
        /// </summary>
        internal Template _packTemplate;

        #endregion

        #region Constructor

        /// <summary>
        /// Uses the Delimited format, so values enter the template unescaped.
        /// </summary>
        public InputCachePackDataWriter(string topLevelInputName, string packTemplateValue, int packedColumnBufferIndex, int outputId)
            : this(topLevelInputName, packTemplateValue, packedColumnBufferIndex, outputId, PackedDataFormatEnum.Delimited)
        {
        }

        public InputCachePackDataWriter(string topLevelInputName, string packTemplateValue, int packedColumnBufferIndex, int outputId, PackedDataFormatEnum format)
        {
            // Only the template is checked; a null or empty template is rejected here, before
            // StartWriter.
            if(string.IsNullOrEmpty(packTemplateValue))
            {
                throw new ArgumentNullException("packTemplateValue");
            }

            _topLevelInputName = topLevelInputName;
            _packTemplateValue = packTemplateValue;
            _packedColumnBufferIndex = packedColumnBufferIndex;
            _outputId = outputId;
            _format = format;
        }

        #endregion

        #region IInputCacheWriter Members

        public void StartWriter()
        {
            try
            {
                // A DotLiquid SyntaxException is rethrown as a plain Exception whose message
                // includes the parser's message; other exceptions pass through unchanged.
                _packTemplate = Template.Parse(_packTemplateValue);
            }
            catch (SyntaxException e)
            {
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "There was an error in the pack template. Please check the syntax for extra or missing curly braces. The error thrown was '{0}': ", e.Message));
            }


            if (_packTemplate == null )
            {
                throw new Exception("Could not parse packed template");
            }
        }

        public void Write(IInputCacheDataProvider provider)
        {
            //validate input
            if(provider == null)
            {       
                throw new ArgumentNullException("provider");
            }

            // Hash keys are table names with spaces removed, so a table named "Order Lines" is
            // reached in the template as OrderLines.
            var drops = new Hash();
            foreach (DataTable dt in provider.GetBufferCache().Tables)
            {
                drops.Add(dt.TableName.Replace(" ", ""), new DataTableDrop(dt, _format));                
            }

            string packedData = _packTemplate.Render(drops);

            IPipelineBufferWrapper rowBuffer = provider.BufferWrapper;
            rowBuffer.AddRow();
            // Only the first row of the top-level table is copied. Each column's Caption must
            // parse as an integer buffer index; for example, Caption "3" writes to buffer column
            // 3.
            DataTable topLevelTable = provider.GetBufferCache().Tables[_topLevelInputName];
            DataRow sourceRow = topLevelTable.Rows[0];
            foreach (DataColumn column in topLevelTable.Columns)
            {
                // DBNull values go through SetNull instead of assignment.
                if (sourceRow[column.Ordinal] == DBNull.Value)
                {
                    rowBuffer.SetNull(Convert.ToInt32(column.Caption));
                }
                else
                {
                    rowBuffer[Convert.ToInt32(column.Caption)] = sourceRow[column.Ordinal];
                }
            }


            // Set after the copy loop, so it overwrites any top-level column whose Caption maps to
            // the same index.
            rowBuffer[_packedColumnBufferIndex] = packedData;
        }

        public void FinishWriter()
        {
        }
        #endregion        
    }

    

    #region DataTableDrop

    /// <summary>
    /// Template view of one cached table. Unknown members resolve to the column of that name in the
    /// first row.
    /// </summary>
    class DataTableDrop : Drop
    {
        private readonly DataTable _dt;
        private readonly PackedDataFormatEnum _format;
        public DataTableDrop(DataTable dt, PackedDataFormatEnum format)
        {
            _dt = dt;
            _format = format;
        }

        /// <summary>
        /// Builds a new list of row drops on every access.
        /// </summary>
        public List<DataRowDrop> Rows
        {
            get
            {
                List<DataRowDrop> rows = new List<DataRowDrop>();
                foreach (DataRow dr in _dt.Rows)
                {
                    rows.Add(new DataRowDrop(dr, _format));
                }

                return rows;
            }
        }

        public override object BeforeMethod(string method)
        {
            // Returns null both for a column the table lacks and for a DBNull value.
            if (!_dt.Columns.Contains(method))
            {
                return null;
            }

            if (_dt.Rows[0][method] != DBNull.Value)
            {
                return EncodeData(_dt.Rows[0][method].ToString());
            }

            return null;
        }

        private string EncodeData(string bufferValue)
        {
            switch(_format)
            {
                case PackedDataFormatEnum.Json:
                    // JsonConvert.ToString wraps the value in double quotes and the first and last
                    // characters are cut off, so the template supplies its own quotes. For
                    // example, a"b becomes a\"b.
                    string s = Newtonsoft.Json.JsonConvert.ToString(bufferValue);
                    return s.Substring(1, s.Length - 2);
                case PackedDataFormatEnum.Xml:
                    // Escapes XML special characters; for example, a<b becomes a&lt;b.
                    return System.Security.SecurityElement.Escape(bufferValue);
                default:
                    return bufferValue;
            }
        }
    }

    #endregion

    #region DataRowDrop

    /// <summary>
    /// Template view of a single row; members resolve to that row's columns.
    /// </summary>
    class DataRowDrop: Drop
    {
        private readonly DataRow _dataRow;
        private readonly PackedDataFormatEnum _format;
        public DataRowDrop(DataRow dataRow, PackedDataFormatEnum format)
        {
            _dataRow = dataRow;
            _format = format;
        }

        public override object BeforeMethod(string method)
        {
            if (!_dataRow.Table.Columns.Contains(method))
            {
                return null;
            }

            if (_dataRow[method] != DBNull.Value)
            {
                return EncodeData(_dataRow[method].ToString());    
            }

            return null;
        }

        private string EncodeData(string bufferValue)
        {
            switch (_format)
            {
                // The quotes are kept here, unlike the table-level drop, so a"b renders as the
                // complete JSON string "a\"b".
                case PackedDataFormatEnum.Json:
                    return Newtonsoft.Json.JsonConvert.ToString(bufferValue);
                case PackedDataFormatEnum.Xml:
                    return System.Security.SecurityElement.Escape(bufferValue);
                default:
                    return bufferValue;
            }
        }
    }
    #endregion

}
