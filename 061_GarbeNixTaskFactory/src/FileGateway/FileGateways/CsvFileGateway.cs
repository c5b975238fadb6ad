/*
 * Validates the rows of one CSV file against serialized filter rules. The constructor checks every
 * input, deserializes the reader settings and builds the content validator. It wraps failures in
 * an Exception whose message quotes the serialized text that caused them. Each ValidateRows call
 * opens a fresh reader over the file, runs validation to the end and disposes the reader, so the
 * calls can be repeated.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.ContentValidators;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;

namespace GarbeNix.TaskFactory.FileGateway.FileGateways
{
    public class CsvFileGateway : IFileGateway
    {
        private readonly string _csvFilePath;
        private readonly CsvFileReaderSettings _fileReaderSettings;
        private readonly CsvFileContentValidator _fileContentValidator;

        public CsvFileGateway(string csvFilePath, IEnumerable<CsvColumnDefinition> columnDefinitions, string serializedFileReaderSettings, string serializedCompositeFilterRowValidationRules)
        {
            if (string.IsNullOrEmpty(csvFilePath))
            {
                throw new ArgumentNullException("csvFilePath");
            }

            // Existence is checked only here; the file is opened again on every ValidateRows call,
            // so its state at that later time is what gets read.
            if (!File.Exists(csvFilePath))
            {
                throw new FileNotFoundException(csvFilePath);
            }

            if (columnDefinitions == null)
            {
                throw new ArgumentNullException("columnDefinitions");
            }

            if (string.IsNullOrEmpty(serializedFileReaderSettings))
            {
                throw new ArgumentNullException("serializedFileReaderSettings");
            }

            if (string.IsNullOrEmpty(serializedCompositeFilterRowValidationRules))
            {
                throw new ArgumentNullException("serializedCompositeFilterRowValidationRules");
            }

            _csvFilePath = csvFilePath;

            try
            {
                // The caught exception's message and the settings text are copied into the new
                // message; the caught exception is not attached as an inner exception.
                _fileReaderSettings = FileGatewayFactory.GetFileReaderSettings(FileType.Csv, serializedFileReaderSettings);
            }
            catch (Exception exc)
            {
                throw new Exception(string.Format("Could not create the File Reader Settings object. Error was '{0}'. The file reader settings value was '{1}'.",
                    exc.Message,
                    serializedFileReaderSettings));
            }

            try
            {
                // A filter document with no filters still yields a validator that accepts every
                // row; an empty string is rejected above before reaching this point.
                _fileContentValidator = new CsvFileContentValidator(
                    new CompositeFilterColumnValidator(serializedCompositeFilterRowValidationRules),
                    columnDefinitions);
            }
            catch (Exception exc)
            {
                throw new Exception(string.Format("Could not create the File Content Validator object. Error was '{0}'. The content validator settings value was '{1}'.",
                    exc.Message,
                    serializedCompositeFilterRowValidationRules));                
            }


        }

        public void ValidateRows()
        {
            // Fail-fast: the first row failing the filters throws RowValidationFailedException out
            // of this method, and the using block still disposes the reader.
            using (var sourceFileReader = FileGatewayFactory.GetFileReader(FileType.Csv, _csvFilePath, _fileReaderSettings))
            {
                _fileContentValidator.ValidateFile(sourceFileReader);
            }
        }

        public void ValidateRows(IOutputReceiver receiver)
        {
            using (var sourceFileReader = FileGatewayFactory.GetFileReader(FileType.Csv, _csvFilePath, _fileReaderSettings))
            {
                _fileContentValidator.ValidateFile(sourceFileReader, receiver);
            }
        }
    }
}
