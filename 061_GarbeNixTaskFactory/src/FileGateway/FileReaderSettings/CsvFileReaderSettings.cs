/*
 * Holds CSV reading options, defaulting to Comma columns, CrLf rows, the Quote text qualifier and
 * a header row. DisplayName supplies labels for property editors.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.FileGateway.FileReaderSettings
{
    public class CsvFileReaderSettings
    {
        [DisplayName("Column Delimiter")]
        public ColumnDelimiter ColumnDelimiter { get; set; } = ColumnDelimiter.Comma;

        [DisplayName("Row Delimiter")]
        public RowDelimiter RowDelimiter { get; set; } = RowDelimiter.CrLf;

        [DisplayName("Text Character")]
        public TextQualifier TextCharacter { get; set; } = TextQualifier.Quote;

        [DisplayName("Column Names In First Row")]
        public bool ColumnNamesInFirstRow { get; set; } = true;
    }
}
