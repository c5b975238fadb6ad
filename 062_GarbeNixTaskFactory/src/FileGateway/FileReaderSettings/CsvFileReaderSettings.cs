/*
 * Plain settings object for reading CSV files, deserialized by XmlSerializer in
 * FileGatewayFactory; that serializer relies on the public parameterless constructor and
 * read-write properties.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.FileGateway.FileReaderSettings
{
    public class CsvFileReaderSettings
    {
        #region Fields

        /// <summary>
        /// These initializers give the values used when the settings string is empty and for any
        /// element missing from the XML: comma, CrLf, quote and headers present.
        /// </summary>
        private ColumnDelimiter _columnDelimiter = ColumnDelimiter.Comma;
        private RowDelimiter _rowDelimiter = RowDelimiter.CrLf;
        private TextQualifier _textCharacter = TextQualifier.Quote;
        private bool _columnNamesInFirstRow = true;
        
        #endregion Fields

        #region Propeties

        /// <summary>
        /// DisplayName supplies the label shown by any UI that reads DisplayNameAttribute, such as
        /// a property grid.
        /// </summary>
        [DisplayName("Column Delimiter")]
        public ColumnDelimiter ColumnDelimiter
        {
            get { return _columnDelimiter; }
            set { _columnDelimiter = value; }
        }

        [DisplayName("Row Delimiter")]
        public RowDelimiter RowDelimiter
        {
            get { return _rowDelimiter; }
            set { _rowDelimiter = value; }
        }

        [DisplayName("Text Character")]
        public TextQualifier TextCharacter
        {
            get { return _textCharacter; }
            set { _textCharacter = value; }
        }

        [DisplayName("Column Names In First Row")]
        public bool ColumnNamesInFirstRow
        {
            get { return _columnNamesInFirstRow; }
            set { _columnNamesInFirstRow = value; }
        }
        #endregion
    }
}
