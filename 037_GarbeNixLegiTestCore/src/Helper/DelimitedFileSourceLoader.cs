/*
 * Reads the delimited data described by a DelimitedFileSourceInformation into a grid. The shorter
 * LoadGrid overloads forward to the full one with a row limit of 0 and a null filter and null
 * excluded columns. The full overload converts the source into a DelimitedFileInformation and
 * chooses a file or in-memory text reader. It wraps that reader in a FlatFileDataReader and hands
 * it to CreateGrid.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text;
using GarbeNix.Common.FileHandling;
using GarbeNix.Common.Sql.RowStoreGrid;
using IGrid = GarbeNix.Common.Sql.RowStoreGrid.IGrid;


namespace GarbeNix.LegiTest.Core.Helper
{
    public static class DelimitedFileSourceLoader
    {
        public static IGrid LoadGrid(DelimitedFileSourceInformation source, bool isDiskBased)
        {
            return LoadGrid(source, isDiskBased, 0, null, null);
        }

        public static IGrid LoadGrid(DelimitedFileSourceInformation source, bool isDiskBased, string filterExpression)
        {
            return LoadGrid(source, isDiskBased, 0, filterExpression, null);
        }

        public static IGrid LoadGrid(DelimitedFileSourceInformation source, bool isDiskBased, System.Int32 rowLimit)
        {
            return LoadGrid(source, isDiskBased, rowLimit, null, null);
        }

        public static IGrid LoadGrid(DelimitedFileSourceInformation source, bool isDiskBased,
            System.Int32 rowLimit, string filterExpression, string excludedColumns)
        {
            if (source == null) throw new System.ArgumentNullException("source");

            var details = new GarbeNix.Common.FileHandling.DelimitedFileInformation(
                source.Delimiter,
                source.Quote,
                source.HasHeaders,
                source.LinesToSkip,
                0,
                source.Columns);

            // A null Encoding falls back to UTF-8, and below a null Culture falls back to the
            // invariant culture.
            var enc = source.Encoding ?? Encoding.UTF8;

                System.Func<TextReader> reader;
                // FileName wins when it holds any non-whitespace text, and FileContent is used
                // only otherwise. The reader is passed as a factory, so no file is opened here.
                if (!string.IsNullOrWhiteSpace(source.FileName))
                {
                    reader = () => new System.IO.StreamReader(source.FileName,enc);
                }
                else
                {
                    reader = () => new System.IO.StringReader(source.FileContent);
                }
                // The data reader is disposed once CreateGrid returns.
                using (var dataReader = new FlatFileDataReader(
                    reader,
                    details,
                    source.Culture ?? CultureInfo.InvariantCulture,
                    enc,
                    source.TreatEmptyAsNull))
                {
                    dataReader.RowLimit = rowLimit;
                    return App.Validation.DataReaderGridExtensions.CreateGrid(dataReader, filterExpression, excludedColumns, isDiskBased);
                }
        }
    }
}
