/*
 * Holds the fixed strings that name and describe the File Gateway source component, locate its
 * embedded icon and UI type, and key its custom properties.
 */
namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    public class Constants
    {
        public const string ComponentName = "TF File Gateway Source";
        public const string ComponentDescription = "Used to validate the rows of a file before sending them to the output";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FileGatewaySource.ico";

        /// <summary>
        /// This is an assembly-qualified type name, so its assembly name, version and public key
        /// token must match the UI assembly exactly for the type to resolve.
        /// </summary>
        public const string UiTypeName =
            "GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.FileGatewaySourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        public const string SourceFile = "Source File";
        public const string FilePropertiesValidationRules = "File Properties Validation Rules";
        public const string RowValidationRules = "Row Validation Rules";
        public const string FileType = "File Type";
        public const string InvalidRowDisposition = "Invalid Row Disposition";
        public const string FileReaderSettings = "File Reader Settings";
    }
}
