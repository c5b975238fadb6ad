/*
 * Shared names for the component: custom property keys, the runtime connection name, and the
 * attribute values for display name, description, icon and editor type.
 */
namespace GarbeNix.TaskFactory.Components.Sources.AzureMLStorage
{
    public class Constants
    {
        public const string ComponentName = "TF Azure ML Storage Source";

        public const string ComponentDescription = "Used to retrieve data from Azure Storage for Azure ML jobs";

        /// <summary>
        /// Property keys must equal the literal names the component's getters and Validate read, or
        /// those reads fall back to their defaults.
        /// </summary>
        public const string StorageContainer = "Container Name";

        public const string BlobFileName = "Blob File Name";

        public const string SkipFirstRow = "Skip First Row";

        public const string ColumnPosition = "Column Position";

        public const string WrapTextInQuotes = "Wrap Text In Quotes";

        /// <summary>
        /// Must equal the literal that AcquireConnections looks up in the runtime connection
        /// collection.
        /// </summary>
        public const string ConnectionName = "AZURESTORAGECONNECTION";

        public const string DisplayName = "TF Azure ML Storage Source";

        public const string Description = "Retrieves data from a blob file in an Azure Storage Container for ML.";

        public const string IconFile =
            "GarbeNix.TaskFactory.Components.Resources.AzureMLSource.ico";

        public const string UiTypeName =
            "GarbeNix.TaskFactory.Components.UI.Sources.AzureML.AzureMLSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        public const string MetadataUrl = "Metadata Url";
    }
}
