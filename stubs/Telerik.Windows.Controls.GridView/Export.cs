// Stand-in for the export of the Telerik UI for WPF grid (GridViewExportOptions, ExportFormat, RadGridView.Export):
// writes the grid's columns and rows as CSV, tab-delimited text, HTML or ExcelML.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls.GridView;

namespace Telerik.Windows.Controls
{
    public enum ExportFormat
    {
        ExcelML,
        Html,
        Csv,
        Text
    }

    public class GridViewExportOptions
    {
        public GridViewExportOptions()
        {
            Format = ExportFormat.Csv;
            ShowColumnHeaders = true;
            Encoding = Encoding.UTF8;
        }

        public ExportFormat Format { get; set; }
        public bool ShowColumnHeaders { get; set; }
        public bool ShowColumnFooters { get; set; }
        public bool ShowGroupFooters { get; set; }
        public Encoding Encoding { get; set; }
        public IEnumerable Items { get; set; }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    internal static class GridViewExporter
    {
        public static void Export(DataGrid grid, Stream stream, GridViewExportOptions options)
        {
            if (stream == null) throw new ArgumentNullException("stream");
            if (options == null) throw new ArgumentNullException("options");
            var columns = grid.Columns.Where(c => c.Visibility == System.Windows.Visibility.Visible).OrderBy(c => c.DisplayIndex).ToList();
            var items = (options.Items ?? grid.Items).Cast<object>().Where(i => i != CollectionView.NewItemPlaceholder).ToList();
            var headers = columns.Select(c => Convert.ToString(c.Header, CultureInfo.CurrentCulture)).ToList();
            var rows = items.Select(item => columns.Select(c => Convert.ToString(GetValue(c, item), CultureInfo.CurrentCulture)).ToList()).ToList();
            var writer = new StreamWriter(stream, options.Encoding ?? Encoding.UTF8);
            switch (options.Format)
            {
                case ExportFormat.Csv:
                    WriteDelimited(writer, headers, rows, options.ShowColumnHeaders, ",", Quote);
                    break;
                case ExportFormat.Text:
                    WriteDelimited(writer, headers, rows, options.ShowColumnHeaders, "\t", s => s);
                    break;
                case ExportFormat.Html:
                    writer.Write("<table>");
                    if (options.ShowColumnHeaders) writer.Write("<tr>" + string.Concat(headers.Select(h => "<th>" + WebUtility.HtmlEncode(h) + "</th>")) + "</tr>");
                    foreach (var row in rows) writer.Write("<tr>" + string.Concat(row.Select(v => "<td>" + WebUtility.HtmlEncode(v) + "</td>")) + "</tr>");
                    writer.Write("</table>");
                    break;
                case ExportFormat.ExcelML:
                    writer.Write("<?xml version=\"1.0\"?><Workbook xmlns=\"urn:schemas-microsoft-com:office:spreadsheet\" xmlns:ss=\"urn:schemas-microsoft-com:office:spreadsheet\"><Worksheet ss:Name=\"Sheet1\"><Table>");
                    if (options.ShowColumnHeaders) WriteExcelRow(writer, headers);
                    foreach (var row in rows) WriteExcelRow(writer, row);
                    writer.Write("</Table></Worksheet></Workbook>");
                    break;
                default:
                    throw new ArgumentOutOfRangeException("options");
            }
            writer.Flush();
        }

        private static object GetValue(DataGridColumn column, object item)
        {
            var bound = column as GridViewBoundColumnBase;
            string path = bound != null && bound.DataMemberBinding != null && bound.DataMemberBinding.Path != null ? bound.DataMemberBinding.Path.Path
                : column.SortMemberPath;
            if (string.IsNullOrEmpty(path)) return null;
            object value = item;
            foreach (var part in path.Split('.'))
            {
                if (value == null) return null;
                var property = TypeDescriptor.GetProperties(value).Find(part, false);
                if (property == null) return null;
                value = property.GetValue(value);
            }
            return value;
        }

        private static string Quote(string value)
        {
            value = value ?? string.Empty;
            return value.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0 ? "\"" + value.Replace("\"", "\"\"") + "\"" : value;
        }

        private static void WriteDelimited(TextWriter writer, List<string> headers, List<List<string>> rows, bool showHeaders, string delimiter, Func<string, string> escape)
        {
            if (showHeaders) writer.WriteLine(string.Join(delimiter, headers.Select(escape)));
            foreach (var row in rows) writer.WriteLine(string.Join(delimiter, row.Select(escape)));
        }

        private static void WriteExcelRow(TextWriter writer, IEnumerable<string> values)
        {
            writer.Write("<Row>" + string.Concat(values.Select(v => "<Cell><Data ss:Type=\"String\">" + WebUtility.HtmlEncode(v) + "</Data></Cell>")) + "</Row>");
        }
    }
}
