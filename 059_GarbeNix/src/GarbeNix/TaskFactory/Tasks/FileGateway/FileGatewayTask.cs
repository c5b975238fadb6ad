/*
 * Implements an SSIS task that checks a source file against configured rules. Validation requires
 * a source path, reader settings and column definitions. Execution first checks file-level
 * properties, skipping that step when no property rules are set, then validates every row. The
 * first failing stage raises an SSIS error and returns Failure. Only CSV files get a row gateway
 * here; any other file type fails row validation with an "unsupported" error.
 */
#region using

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.FileGateways;
using GarbeNix.TaskFactory.FileGateway.FileProperties;

using IDTSComponentEvents = Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents;

#endregion

namespace GarbeNix.TaskFactory.Tasks.FileGateway
{
	[EditorBrowsable(EditorBrowsableState.Never)]
    [Guid("AC170789-F2EC-423D-A265-D8290869C710")]

	[DtsTask(
		DisplayName = "TF File Gateway Task", 
		Description = "Check the validity of a file", 
		TaskContact = "TF File Gateway Task;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example", 
		IconResource = "GarbeNix.TaskFactory.Tasks.Resources.FileGateway.ico", 
		TaskType = "DTS100",
		UITypeName = "GarbeNix.TaskFactory.Tasks.UI.FileGateway.FileGatewayTaskUI, GarbeNix.TaskFactory.Tasks140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
	public class FileGatewayTask : TaskBase
	{
        /// <summary>
        /// Set at the start of ExecuteTask; both validation methods use it to raise their errors.
        /// </summary>
        private IDTSComponentEvents _componentEvents;

		#region Properties

		[TaskProperty]
		public string SourceFilePath { get; set; }

		[TaskProperty]
		public FileType FileType { get; set; }

		[TaskProperty]
		public string FileReaderSettings { get; set; }

		[TaskProperty]
		public string SourceFileColumnDefinitions { get; set; }

		[TaskProperty]
		public string ValidRowsOutputFilePath { get; set; }

		[TaskProperty]
		public string InvalidRowsOutputFilePath { get; set; }

        [TaskProperty]
		public string RowValidationRules { get; set; }

        [TaskProperty]
		public string FilePropertiesValidationRules { get; set; }

		#endregion

        #region Task Overrides

		/// <summary>
		/// Each setting must only be non-empty; the first missing one is reported and stops
		/// validation.
		/// </summary>
		internal override DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log)
		{
            Licensing.CheckLicense("IsFileGatewayTaskEnabled");

			if (string.IsNullOrEmpty(SourceFilePath))
			{
				componentEvents.FireError(
					0,
					"Validate",
					"A File To Validate has not been defined.",
					string.Empty,
					0);

				return DTSExecResult.Failure;
			}

			if (string.IsNullOrEmpty(FileReaderSettings))
			{
				componentEvents.FireError(
					0,
					"Validate",
					"The File Format settings need to be set",
					string.Empty,
					0);

				return DTSExecResult.Failure;
			}

			if (string.IsNullOrEmpty(SourceFileColumnDefinitions))
			{
				componentEvents.FireError(
					0,
					"Validate",
					"No columns have been defined.",
					string.Empty,
					0);

				return DTSExecResult.Failure;
			}

			return DTSExecResult.Success;
		}

        internal override DTSExecResult ExecuteTask(
			Connections connections, 
			VariableDispenser variableDispenser, 
			IDTSComponentEvents componentEvents, 
			IDTSLogging log, 
			object transaction)
		{
		    _componentEvents = componentEvents;
	        // Property checks come first; rows are read only if the properties pass.
	        if (!ValidateFileProperties())
	        {
                return DTSExecResult.Failure;
	        }

            if (!ValidateRowData())
            {
                return DTSExecResult.Failure;
            }

            return DTSExecResult.Success;
		}

        #endregion

        #region Validation Methods

        /// <summary>
        /// Builds the column definitions and gateway for the file type. A missing gateway means the
        /// type has no row support. A RowValidationFailedException is reported with the offending
        /// row; other exceptions propagate out of ExecuteTask.
        /// </summary>
        private bool ValidateRowData()
        {
            var columnDefinitions = GetSourceColumns(FileType, SourceFileColumnDefinitions);
            var fileGateway = GetFileGateway(FileType, SourceFilePath, columnDefinitions, FileReaderSettings, RowValidationRules);
            if (fileGateway == null)
            {
                _componentEvents.FireError(
                    0,
                    "File Validation Failed",
                    "Row validation is not supported for file type " + FileType + ".",
                    string.Empty,
                    0);
                return false;
            }
            try
            {
                fileGateway.ValidateRows();
            }
            catch (RowValidationFailedException exception)
            {
                _componentEvents.FireError(
                    0, 
                    "File Validation Failed",
					"Row of data: " + ExplodeRowOfData(exception.RowOfData),
                    string.Empty,
                    0);
                return false;
            }
            return true;
        }

        /// <summary>
        /// CSV columns are deserialized as CsvColumnDefinition so that GetFileGateway's cast can
        /// succeed.
        /// </summary>
        private static IEnumerable<ColumnDefinition> GetSourceColumns(FileType fileType, string sourceFileColumnDefinitions)
        {
            if (fileType == FileType.Csv)
            {
                return ListToXmlSerializer.DeserializeListObject<CsvColumnDefinition>(sourceFileColumnDefinitions);
            }
            return ListToXmlSerializer.DeserializeListObject<ColumnDefinition>(sourceFileColumnDefinitions);
        }

        private static IFileGateway GetFileGateway(FileType fileType, string filePath, IEnumerable<ColumnDefinition> columnDefinitions, string readerSettings, string rowValidationRules)
        {
            if (fileType == FileType.Csv)
            {
                // The cast relies on GetSourceColumns having produced CSV column definitions for
                // the same file type.
                return new CsvFileGateway(filePath, (IEnumerable<CsvColumnDefinition>)columnDefinitions, readerSettings, rowValidationRules);
            }
            return null;
        }

        private bool ValidateFileProperties()
        {
            // With no property rules, the property check passes without reading the file.
            if (string.IsNullOrEmpty(FilePropertiesValidationRules))
            {
                return true;
            }
            var fileProperties = FileGatewayFactory.GetFileProperties(FileType, SourceFilePath, FileReaderSettings, FilePropertiesValidationRules);
            if (fileProperties == null)
            {
                _componentEvents.FireError(
                    0,
                    "File Validation Failed When Checking File Properties",
                    "File property validation is not supported for file type " + FileType + ".",
                    string.Empty,
                    0);
                return false;
            }
            // Properties are loaded before the validator reads them.
            fileProperties.LoadProperties();

            var filePropertiesValidator = new FilePropertiesValidator(FilePropertiesValidationRules);
            var isValid = filePropertiesValidator.ValidateFile(fileProperties);
            if (!isValid)
            {
                _componentEvents.FireError(
                    0,
                    "File Validation Failed When Checking File Properties",
					"File Properties - " + fileProperties,
					string.Empty,
					0);
            }
            return isValid;
        }

        /// <summary>
        /// Joins a row's columns as Key=Value pairs separated by commas, skipping keys ending in
        /// "_Length". For example, Name=Bob, Name_Length=3, Age=4 gives "Name=Bob,Age=4". The flag
        /// adds a comma before every entry after the first written one.
        /// </summary>
        private static string ExplodeRowOfData(ICollection<KeyValuePair<string, object>> rowOfData)
        {
            var explodedRow = new StringBuilder(1000);
            bool first = false;
            foreach (var column in rowOfData.Where(column => !column.Key.EndsWith("_Length")))
            {
                if (first)
                {
                    explodedRow.Append(",");
                }
                explodedRow.Append(string.Format("{0}={1}", column.Key, column.Value));
                first = true;
            }
            return explodedRow.ToString();
        }

        #endregion
    }
}
