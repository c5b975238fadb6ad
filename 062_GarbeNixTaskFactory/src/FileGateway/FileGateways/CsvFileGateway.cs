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
    /// <summary>
    /// Validates the rows of one CSV file against column rules. Settings and validators are built
    /// once, and each validation run opens the file again.
    /// </summary>
    public class CsvFileGateway : IFileGateway
    {
        /// <summary>
        /// Path of the csv file
        /// </summary>
        private readonly string _csvFilePath;

        /// <summary>
        /// File reader settings
        /// </summary>
        private readonly CsvFileReaderSettings _fileReaderSettings;

        /// <summary>
        /// validator used to validate the contents of the csv file
        /// </summary>
        private readonly CsvFileContentValidator _contentValidator;
        
        /// <summary>
        /// Handles reading the delimited csv file creating file/column/row validator instances
        /// and reporting on the contents of the file.
        /// </summary>
        /// <param name="csvFilePath">Path to the file</param>
        /// <param name="columnDefinitions">Column Definitions to define columns and data types.</param>
        /// <param name="serializedFileReaderSettings">Serialized file reader settings who's type is an instance of <see cref="CsvFileReaderSettings"/>.</param>
        /// <param name="serializedCompositeFilterRowValidationRules">Serialized row column rules that would make</param>
        public CsvFileGateway(string csvFilePath,
                              IEnumerable<CsvColumnDefinition> columnDefinitions,
                              string serializedFileReaderSettings,
                              string serializedCompositeFilterRowValidationRules)
        {
            // Every argument is checked before any parsing, so bad input fails before any settings
            // are deserialized. File.Exists is also false for paths that cannot be accessed.
            if (string.IsNullOrEmpty(csvFilePath))
            {
                throw new ArgumentNullException("csvFilePath");
            }

            if(!File.Exists(csvFilePath))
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

            // The wrapper keeps only the inner message, not the inner exception, and adds the raw
            // settings text for diagnosis.
            try
            {
                // The dynamic result is converted to CsvFileReaderSettings at run time.
                _fileReaderSettings = FileGatewayFactory.GetFileReaderSettings(FileType.Csv, serializedFileReaderSettings);
            }
            catch (Exception x)
            {
                throw new Exception(string.Format("Could not create the File Reader Settings object. Error was '{0}'. The file reader settings value was '{1}'.", x.Message, serializedFileReaderSettings));
            }

            // Failures from rule parsing and from the validator constructor are reported together
            // with the raw rule text.
            try
            {
                var columnValidator = new CompositeFilterColumnValidator(serializedCompositeFilterRowValidationRules);
                _contentValidator = new CsvFileContentValidator(columnValidator, columnDefinitions);
            }
            catch (Exception x)
            {
                throw new Exception(string.Format("Could not create the File Content Validator object. Error was '{0}'. The content validator settings value was '{1}'.", x.Message, serializedCompositeFilterRowValidationRules));
            }
            
        }

        /// <summary>
        /// Validates the contents of the supplied csv file without an <see cref="IOutputReceiver"/>; an invalid row
        /// throws a <see cref="RowValidationFailedException"/>
        /// </summary>
        public void ValidateRows()
        {
            // The using block disposes the reader even when an invalid row throws partway through
            // the file.
            using (IFileReader fileReader = FileGatewayFactory.GetFileReader(
                FileType.Csv,
                _csvFilePath,
                _fileReaderSettings))
            {
                _contentValidator.ValidateFile(fileReader);
            }
        }

        /// <summary>
        /// Valid rows go to ReceiveValidRow and invalid rows to ReceiveInvalidRow, and the run
        /// continues past invalid rows. A null receiver throws.
        /// </summary>
        public void ValidateRows(IOutputReceiver receiver)
        {
            using (IFileReader fileReader = FileGatewayFactory.GetFileReader(
                FileType.Csv,
                _csvFilePath,
                _fileReaderSettings))
            {
                _contentValidator.ValidateFile(fileReader, receiver);
            }
        }
    }
}
