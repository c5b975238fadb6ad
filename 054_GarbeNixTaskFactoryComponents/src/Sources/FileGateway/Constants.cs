using GarbeNix.TaskFactory.FileGateway;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    /// <summary>
    /// Constants used for the file gateway source
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// The name of the component
        /// </summary>
        public const string ComponentName = "TF File Gateway Source";

        /// <summary>
        /// The description of the component
        /// </summary>
        public const string ComponentDescription = "Used to validate the rows of a file before sending them to the output";

        /// <summary>
        /// The icon file name used for the component
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FileGatewaySource.ico";

        /// <summary>
        /// The assembly qualified name of the UITypeName
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.FileGatewaySourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

		/// <summary>
		/// The property Source File
		/// </summary>
	    public const string SourceFile = "Source File";

		/// <summary>
		/// The property File Properties Validation Rules
		/// </summary>
		public const string FilePropertiesValidationRules = "File Properties Validation Rules";

		/// <summary>
		/// The property Row Validation Rules
		/// </summary>
		public const string RowValidationRules = "Row Validation Rules";

		/// <summary>
		/// The property File Type
		/// </summary>
		public const string FileType = "File Type";

		/// <summary>
		/// The property Invalid Row Disposition
		/// </summary>
		public const string InvalidRowDisposition = "Invalid Row Disposition";

	    /// <summary>
	    /// The property File Reader Settings
	    /// </summary>
	    public const string FileReaderSettings = "File Reader Settings";
    }
}
