/*
 * Reads CSV records one at a time and turns each into a name-to-value collection using the column
 * definitions. It then sends the row to the valid or invalid callback, according to the column
 * validator. Either callback may be null, and rows of that kind are then skipped silently.
 * Malformed input surfaces as MalformedDelimitedException from the reader and is rethrown
 * unchanged.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.FileGateway.ContentValidators
{
    public class CsvFileContentValidator : FileGatewayContentValidator
    {
        public CsvFileContentValidator(IColumnValidator columnValidator, IEnumerable<ColumnDefinition> columnDefinitions) : base(columnValidator, columnDefinitions)
        {
        }

        protected override void ValidateFile(IFileReader sourceFileReader, Action<ICollection<KeyValuePair<string, object>>> validRowAction, Action<ICollection<KeyValuePair<string, object>>> invalidRowAction)
        {
            if (sourceFileReader == null)
            {
                throw new ArgumentNullException("sourceFileReader");
            }

            try
            {
                while (sourceFileReader.ReadNextRecord())
                {
                    var theLine = GetSingleLine(sourceFileReader, ColumnDefinitions);

                    if (ColumnValidator.ValidateColumns(theLine))
                    {
                        if (validRowAction != null)
                        {
                            validRowAction(theLine);
                        }
                    }
                    else
                    {
                        if (invalidRowAction != null)
                        {
                            invalidRowAction(theLine);
                        }
                    }
                }
            }
            catch (MalformedDelimitedException)
            {
                throw;
            }
        }

        private static ICollection<KeyValuePair<string, object>> GetSingleLine(IFileReader reader, IEnumerable<ColumnDefinition> columnDefinitions)
        {
            var dictionary = new Dictionary<string, object>();

            // Every definition is cast to CsvColumnDefinition here, so any other ColumnDefinition
            // type in the list makes the cast throw InvalidCastException.
            foreach (CsvColumnDefinition column in columnDefinitions)
            {
                var val = reader[column.Index];
                dictionary.Add(column.Name, column.ConvertDataToType(reader[column.Index]));
                // Each column also gets a companion "<Name>_Length" entry holding the raw value's
                // string length, or 0 when the raw value is null. For example, raw "abc" in column
                // City adds City_Length = 3. Duplicate names make Dictionary.Add throw.
                dictionary.Add(string.Format(CultureInfo.InvariantCulture, "{0}_Length", column.Name), val == null ? 0 : Convert.ToString(val).Length);
            }

            return dictionary;
        }        
    }
}
