/*
 * Holds the fixed strings the Hadoop WebHDFS source relies on: its display name, the runtime
 * connection key, the names of the custom properties it creates and reads, two warning formats,
 * and the icon and designer UI type named in its component attribute.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Hadoop
{
    public class Constants
    {
        public const string ComponentName = "TF Hadoop WebHDFS Source";
        /// <summary>
        /// SetupComponent gives the new runtime connection this same text, so AcquireConnections
        /// can find it by this key.
        /// </summary>
        public const string ConnectionName = "HADOOPCONNECTION";

        public const string FileName = "File Name";
        public const string RowDelimiter = "Row Delimiter";
        public const string ColumnDelimiter = "Column Delimiter";
        public const string QuotedTextCharacter = "Quoted Text Character";
        public const string DoesDataContainHeaders = "Does Data Contain Headers";
        
        public const string ColumnIndex = "Packed Data Column Index";
        public const string FileType = "File Type";
        public const string ColumnDataPotentialTruncationWarningFormat = "Data sent to output column \"{0}\" may be truncated during execution.";
        public const string ColumnDataTruncatedWarningFormat = "Data sent to output column \"{0}\" was truncated.";

        public const string IconFile = @"GarbeNix.TaskFactory.Components.Resources.HadoopSource.ico";

        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Hadoop.HadoopSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
