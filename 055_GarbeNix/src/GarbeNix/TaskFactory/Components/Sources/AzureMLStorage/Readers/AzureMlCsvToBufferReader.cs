using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.Components.Sources.AzureMLStorage.Readers
{
    /// <summary>
    /// Reads a comma-separated blob from Azure storage into the output buffer: field SortKeyPosition of each record
    /// goes to the column's buffer slot. A value that does not convert fails the component, is left null, or sends
    /// the row to the error buffer, as the error row disposition says. Both rowsets are ended when the blob is read.
    /// </summary>
    public class AzureMlCsvToBufferReader
    {
        private readonly IAzureStorageStreamDownload _download;
        private readonly IPipelineBufferWrapper _buffer;
        private readonly List<ColumnInfo> _columns;
        private readonly string _container;
        private readonly string _blobName;
        private readonly bool _skipFirstRow;
        private IPipelineBufferWrapper _errorBuffer;
        private int _errorDescriptionIndex = -1;
        private DTSRowDisposition _disposition = DTSRowDisposition.RD_FailComponent;

        public AzureMlCsvToBufferReader(IAzureStorageStreamDownload download, IPipelineBufferWrapper buffer, List<ColumnInfo> columns,
            string container, string blobName, bool skipFirstRow)
        {
            _download = download;
            _buffer = buffer;
            _columns = columns;
            _container = container;
            _blobName = blobName;
            _skipFirstRow = skipFirstRow;
        }

        public void SetErrorBuffer(IPipelineBufferWrapper errorBuffer, int errorDescriptionIndex, int errorOutputId)
        {
            _errorBuffer = errorBuffer;
            _errorDescriptionIndex = errorDescriptionIndex;
        }

        public void SetErrorRowDisposition(DTSRowDisposition disposition)
        {
            _disposition = disposition;
        }

        public void BuildBuffer()
        {
            using (var reader = new DelimitedReader(new StreamReader(_download.GetDownloadStream(_container, _blobName)), _skipFirstRow, ',', '\n', '"'))
            {
                while (reader.ReadNextRecord())
                {
                    var values = new object[_columns.Count];
                    string error = null;
                    for (var i = 0; i < _columns.Count && error == null; i++)
                    {
                        var column = _columns[i];
                        var data = column.SortKeyPosition < reader.FieldCount ? reader[column.SortKeyPosition] : null;
                        try
                        {
                            values[i] = Convert(data, column.DataType);
                        }
                        catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
                        {
                            error = string.Format(CultureInfo.InvariantCulture, "Column '{0}' could not take the value '{1}': {2}", column.Name, data, ex.Message);
                        }
                    }

                    if (error != null && _disposition == DTSRowDisposition.RD_FailComponent)
                    {
                        throw new FormatException(error);
                    }
                    if (error != null && _disposition == DTSRowDisposition.RD_RedirectRow)
                    {
                        if (_errorBuffer != null)
                        {
                            _errorBuffer.AddRow();
                            if (_errorDescriptionIndex >= 0)
                            {
                                _errorBuffer[_errorDescriptionIndex] = error;
                            }
                        }
                        continue;
                    }

                    _buffer.AddRow();
                    for (var i = 0; i < _columns.Count; i++)
                    {
                        if (values[i] == null)
                        {
                            _buffer.SetNull(_columns[i].BufferIndex);
                        }
                        else
                        {
                            _buffer[_columns[i].BufferIndex] = values[i];
                        }
                    }
                }
            }

            _buffer.SetEndOfRowset();
            _errorBuffer?.SetEndOfRowset();
        }

        private static object Convert(string data, DataType dataType)
        {
            var type = PipelineComponent.BufferTypeToDataRecordType(dataType);
            if (type == typeof(string))
            {
                return data;
            }
            if (string.IsNullOrEmpty(data))
            {
                return null;
            }
            if (type == typeof(byte[]))
            {
                return System.Convert.FromBase64String(data);
            }
            if (type == typeof(Guid))
            {
                return new Guid(data);
            }
            if (type == typeof(bool) && (data == "0" || data == "1"))
            {
                return data == "1";
            }
            return System.Convert.ChangeType(data, type, CultureInfo.InvariantCulture);
        }
    }
}
