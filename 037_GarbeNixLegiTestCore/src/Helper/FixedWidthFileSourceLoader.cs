using System.Globalization;
using System.IO;
using System.Text;
using GarbeNix.Common.FileHandling;
using IGrid = GarbeNix.Common.Sql.RowStoreGrid.IGrid;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Loads a grid from a fixed-width file, the fixed-width counterpart of <see cref="DelimitedFileSourceLoader"/>.
    /// </summary>
    public static class FixedWidthFileSourceLoader
    {
        public static IGrid LoadGrid(FixedWidthFileSourceInformation source, bool isDiskBased, int rowsToRead)
        {
            return LoadGrid(source, isDiskBased, rowsToRead, null, null);
        }

        /// <summary>
        /// Reads the file (or FileContent when no file name is set); a rowsToRead of 0 reads every row.
        /// </summary>
        public static IGrid LoadGrid(FixedWidthFileSourceInformation source, bool isDiskBased, int rowsToRead,
            string filterExpression, string excludedColumns)
        {
            if (source == null) throw new System.ArgumentNullException("source");

            var details = new FlatFileInformation(source.HasHeaders, source.LinesToSkip, source.Columns, source.FileType);
            var enc = source.Encoding ?? Encoding.UTF8;

            System.Func<TextReader> reader;
            if (!string.IsNullOrWhiteSpace(source.FileName))
            {
                reader = () => new StreamReader(source.FileName, enc);
            }
            else
            {
                reader = () => new StringReader(source.FileContent);
            }

            using (var dataReader = new FlatFileDataReader(reader, details, source.Culture ?? CultureInfo.InvariantCulture, enc, source.TreatEmptyAsNull))
            {
                dataReader.RowLimit = rowsToRead;
                return App.Validation.DataReaderGridExtensions.CreateGrid(dataReader, filterExpression, excludedColumns, isDiskBased);
            }
        }
    }
}
