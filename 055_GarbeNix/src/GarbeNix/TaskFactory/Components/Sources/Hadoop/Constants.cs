/*
 * Holds the string constants for a WebHDFS source component: its display name, the runtime
 * connection name, labels such as File Name, Row Delimiter and File Type, two truncation warning
 * formats, and the identifiers of its embedded icon and UI type.
 */
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Hadoop
{
    public class Constants
    {
        public const string ComponentName = "TF Hadoop WebHDFS Source";
        public const string ConnectionName = "HADOOPCONNECTION";
        public const string FileName = "File Name";
        public const string RowDelimiter = "Row Delimiter";
        public const string ColumnDelimiter = "Column Delimiter";
        public const string QuotedTextCharacter = "Quoted Text Character";
        public const string DoesDataContainHeaders = "Does Data Contain Headers";
        public const string ColumnIndex = "Packed Data Column Index";
        public const string FileType = "File Type";

        /// <summary>
        /// The {0} placeholder takes the output column name, so these strings are meant to be
        /// passed through string.Format with that name.
        /// </summary>
        public const string ColumnDataPotentialTruncationWarningFormat = "Data sent to output column \"{0}\" may be truncated during execution.";
        public const string ColumnDataTruncatedWarningFormat = "Data sent to output column \"{0}\" was truncated.";

        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.HadoopSource.ico";

        /// <summary>
        /// An assembly-qualified type name, so it must match the UI assembly's name, version and
        /// public key token exactly.
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Hadoop.HadoopSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
