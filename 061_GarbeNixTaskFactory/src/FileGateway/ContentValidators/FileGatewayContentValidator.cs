/*
 * Base for validators that walk a file's rows and report each one as valid or invalid. The two
 * public ValidateFile overloads choose the callbacks and hand them to the subclass's protected
 * ValidateFile, which does the reading.
 */
using System;
using System.Collections.Generic;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;

namespace GarbeNix.TaskFactory.FileGateway.ContentValidators
{
    public abstract class FileGatewayContentValidator
    {
        protected readonly IColumnValidator ColumnValidator;
        protected readonly IEnumerable<ColumnDefinition> ColumnDefinitions;

        protected abstract void ValidateFile(IFileReader sourceFileReader, Action<ICollection<KeyValuePair<string, object>>> validRowAction, Action<ICollection<KeyValuePair<string, object>>> invalidRowAction);

        protected FileGatewayContentValidator(IColumnValidator columnValidator, IEnumerable<ColumnDefinition> columnDefinitions)
        {
            // Both dependencies are required because the subclass uses them on every row.
            if (columnValidator == null)
            {
                throw new ArgumentNullException("columnValidator");
            }

            if (columnDefinitions == null)
            {
                throw new ArgumentNullException("columnDefinitions");
            }

            ColumnValidator = columnValidator;
            ColumnDefinitions = columnDefinitions;
        }

        /// <summary>
        /// Fail-fast mode: valid rows are ignored, and the first invalid row stops validation by
        /// throwing RowValidationFailedException carrying that row.
        /// </summary>
        public void ValidateFile(IFileReader sourceFileReader)
        {
            Action<ICollection<KeyValuePair<string, object>>> invalidRowDirective = pairs =>
            {
                throw new RowValidationFailedException(pairs);
            };

            ValidateFile(sourceFileReader, null, invalidRowDirective);
        }

        /// <summary>
        /// Streaming mode: every row goes to the receiver's ReceiveValidRow or ReceiveInvalidRow,
        /// so processing continues past invalid rows unless the receiver throws.
        /// </summary>
        public void ValidateFile(IFileReader sourceFileReader, IOutputReceiver receiver)
        {
            if (receiver == null)
            {
                throw new ArgumentNullException("receiver");
            }

            Action<ICollection<KeyValuePair<string, object>>> validRowDirective = receiver.ReceiveValidRow;
            Action<ICollection<KeyValuePair<string, object>>> invalidRowDirective = receiver.ReceiveInvalidRow;

            ValidateFile(sourceFileReader, validRowDirective, invalidRowDirective);
        }
    }
}
