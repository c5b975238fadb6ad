/*
 * Holds string constants whose values match their own names, covering a source file path,
 * validation mode and rules, column definitions, file type, reader settings and separate output
 * paths for valid and invalid rows.
 */
namespace GarbeNix.TaskFactory.Tasks.UI.FileGateway
{
    /// <summary>
    /// Being internal, these keys are reachable only from within the same assembly.
    /// </summary>
    internal class Constants
    {
        public const string SourceFilePath = "SourceFilePath";
        public const string ValidationMode = "ValidationMode";
        public const string SourceFileColumnDefinitions = "SourceFileColumnDefinitions";
        public const string FilePropertiesValidationRules = "FilePropertiesValidationRules";
        public const string RowValidationRules = "RowValidationRules";
        public const string ValidRowsOutputFilePath = "ValidRowsOutputFilePath";
        public const string InvalidRowsOutputFilePath = "InvalidRowsOutputFilePath";
        public const string FileType = "FileType";
        public const string FileReaderSettings = "FileReaderSettings";
    }
}
