/*
 * Reads a delimited file record by record and turns each record into a name-to-value row. The
 * column validator's verdict decides whether the row goes to the valid or the invalid callback.
 * Each row holds every defined column's converted value plus a companion "_Length" entry with the
 * raw text length, so rules can test both content and size. Reading ends when the reader runs out
 * of records or a callback throws.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.TaskFactory.DelimitedFileReader;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.DataReaders;

namespace GarbeNix.TaskFactory.FileGateway.ContentValidators
{
    public class CsvFileContentValidator : FileGatewayContentValidator
    {
        public CsvFileContentValidator(IColumnValidator columnValidator, IEnumerable<ColumnDefinition> columnDefinitions) : base(columnValidator, columnDefinitions)
        {
        }

        protected override void ValidateFile(
            IFileReader sourceFileReader, 
            Action<ICollection<KeyValuePair<string, object>>> validRowAction,
            Action<ICollection<KeyValuePair<string, object>>> invalidRowAction)
        {
            if (sourceFileReader == null)
            {
                throw new ArgumentNullException("sourceFileReader");
            }

            try
            {
                while (sourceFileReader.ReadNextRecord())
                {
                    // A new dictionary is built for each record, so a callback may keep the row it
                    // receives.
                    var rowOfData = GetRowOfData(sourceFileReader, ColumnDefinitions);

                    if (ColumnValidator.ValidateColumns(rowOfData))
                    {
                        // A null callback means that outcome is ignored; the no-receiver entry
                        // point in the base class passes null for valid rows.
                        if (validRowAction != null)
                        {
                            validRowAction(rowOfData);
                        }
                        // continue skips the invalid branch, so each row is reported at most once.
                        continue;
                    }

                    if (invalidRowAction != null)
                    {
                        invalidRowAction(rowOfData);
                    }
                }
            }
            catch (MalformedDelimitedException)
            {
                
                throw;
            }


        }

        /// <summary>
        /// Keys come from column names, and Dictionary.Add throws ArgumentException if two
        /// definitions share a name or a name matches another column's generated "_Length" key.
        /// </summary>
        private static ICollection<KeyValuePair<string, object>> GetRowOfData(IFileReader sourceFileReader, IEnumerable<ColumnDefinition> outputColumns)
        {
            var dict = new Dictionary<string, object>();
            // The foreach cast requires every definition to be a CsvColumnDefinition; any other
            // subtype throws InvalidCastException.
            foreach (CsvColumnDefinition column in outputColumns)
            {
                var value = sourceFileReader[column.Index];
                dict.Add(column.Name, column.ConvertDataToType(sourceFileReader[column.Index]));
                // Length is measured on the raw field text, not the converted value: raw "00042"
                // in column Qty gives Qty_Length 5 whatever the conversion returns, and a null
                // field gives 0.
                dict.Add(string.Format(CultureInfo.InvariantCulture, "{0}_Length", column.Name), value != null ? Convert.ToString(value).Length : 0);
            }

            return dict;
        }

    }
}
