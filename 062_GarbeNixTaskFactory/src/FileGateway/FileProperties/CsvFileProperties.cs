/*
 * Fills in the CSV-specific file properties by opening the file with a DelimitedReader set up from
 * the constructor's delimiter, qualifier and header settings. It runs as the second step of
 * FilePropertiesBase.LoadProperties, after size and modified date are set.
 */
using System.IO;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.FileGateway.FileProperties
{
    public class CsvFileProperties : FilePropertiesBase
    {
        private readonly char _columnDelimiter;
        private readonly char _rowDelimiter;
        private readonly char _textQualifier;
        private readonly bool _firstRowContainsHeaders;
        private readonly bool _shouldReadNumberOfRows;

        public CsvFileProperties(string filePath,
                                 char columnDelimiter,
                                 char rowDelimiter,
                                 char quoteCharacter,
                                 bool firstRowContainsHeaders,
                                 bool shouldReadNumberOfRows) : base(filePath)
        {
            _columnDelimiter = columnDelimiter;
            _rowDelimiter = rowDelimiter;
            _textQualifier = quoteCharacter;
            _shouldReadNumberOfRows = shouldReadNumberOfRows;
            _firstRowContainsHeaders = firstRowContainsHeaders;
        }



        protected override void LoadFileProperties()
        {
            using (var reader = File.OpenText(FilePath))
            using (var delimitedReader = new DelimitedReader(reader, _firstRowContainsHeaders, _columnDelimiter, _rowDelimiter, _textQualifier))
            {
                // The header column count is always taken, while rows are counted only on request,
                // since counting reads the whole file.
                HeaderColumnsCount = delimitedReader.GetFieldHeaders().Length;

                if (!_shouldReadNumberOfRows)
                {
                    return;
                }

                // Each record read adds one, so three records on a new object, where NumberOfRows
                // starts at 0, leave it at 3.
                while (delimitedReader.ReadNextRecord())
                {
                    NumberOfRows++;
                }
            }
            
        }
    }
}
