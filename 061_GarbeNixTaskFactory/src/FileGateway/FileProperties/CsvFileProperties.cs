/*
 * Collects CSV-specific facts about a file: the header column count and, if requested, the number
 * of data records. It opens the file with a DelimitedReader configured with the given delimiters
 * and quote character. It runs when the base class's LoadProperties calls LoadFileProperties.
 */
using System.IO;
using System.Threading.Tasks;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.FileGateway.FileProperties
{
    public class CsvFileProperties : FilePropertiesBase
    {
        private readonly char _columnDelimiter;
        private readonly char _rowDelimiter;
        private readonly char _quoteCharacter;
        private readonly bool _firstRowContainsHeaders;
        private readonly bool _shouldReadNumberOfRows;

        public CsvFileProperties(string filePath, char columnDelimiter, char rowDelimiter, char quoteCharacter, bool firstRowContainsHeaders, bool shouldReadNumberOfRows) : base(filePath)
        {
            _columnDelimiter = columnDelimiter;
            _rowDelimiter = rowDelimiter;
            _quoteCharacter = quoteCharacter;
            _shouldReadNumberOfRows = shouldReadNumberOfRows;
            _firstRowContainsHeaders = firstRowContainsHeaders;
        }
        protected override void LoadFileProperties()
        {
            using (var sr = File.OpenText(FilePath))
            {
                using (var dr = new DelimitedReader(sr, _firstRowContainsHeaders, _columnDelimiter, _rowDelimiter, _quoteCharacter))
                {
                    HeaderColumnsCount = dr.GetFieldHeaders().Length;

                    // Skipping the count avoids reading the whole file; NumberOfRows then keeps
                    // whatever value it already had, zero for a fresh instance.
                    if (!_shouldReadNumberOfRows)
                    {
                        return;
                    }

                    while (dr.ReadNextRecord())
                    {
                        NumberOfRows++;
                    }
                }
            }
        }
    }
}
