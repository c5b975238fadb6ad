/*
 * Base for file content validators: it holds the column validator and column definitions and
 * offers two public ways to run a subclass's row loop. Without a receiver, valid rows are
 * discarded and the first invalid row throws RowValidationFailedException carrying that row, which
 * ends the run. With a receiver, its ReceiveValidRow and ReceiveInvalidRow methods become the two
 * callbacks, so every row is reported.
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

        protected FileGatewayContentValidator(IColumnValidator columnValidator, IEnumerable<ColumnDefinition> columnDefinitions)
        {
            // Both dependencies are checked here, so subclasses can use the fields without their
            // own null checks.
            if (columnValidator == null)
            {
				throw new ArgumentNullException("columnValidator");
            }

            if(columnDefinitions == null)
            {
                throw new ArgumentNullException("columnDefinitions");
            }

			ColumnValidator = columnValidator;
            ColumnDefinitions = columnDefinitions;
        }

        public void ValidateFile(IFileReader sourceFileReader)
        {
            ValidateFile(sourceFileReader, null, c => { throw new RowValidationFailedException(c); }); //Throw an exception on invalid rows.
        }

        public void ValidateFile(IFileReader sourceFileReader, IOutputReceiver receiver)
        {
            if (receiver == null)
            {
                throw new ArgumentNullException("receiver");
            }

            // The delegates are bound to this receiver instance, which is why receiver is
            // null-checked before they are created.
            var validRowAction = new Action<ICollection<KeyValuePair<string, object>>>(receiver.ReceiveValidRow);
            var invalidRowAction = new Action<ICollection<KeyValuePair<string, object>>>(receiver.ReceiveInvalidRow);
            ValidateFile(sourceFileReader, validRowAction, invalidRowAction);
        }

        /// <summary>
        /// Subclasses supply the per-record loop, and either callback may arrive as null.
        /// </summary>
        protected abstract void ValidateFile(
            IFileReader sourceFileReader,
            Action<ICollection<KeyValuePair<string, object>>> validRowAction,
            Action<ICollection<KeyValuePair<string, object>>> invalidRowAction);
    }
}
