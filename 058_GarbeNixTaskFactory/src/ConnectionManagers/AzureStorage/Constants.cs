namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    /// <summary>
    /// Defines the constants of the Azure Storage connection
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Gets the type of a connetion
        /// </summary>
        public const string ConnectionType = "AzureStorageConnectionTF";

        /// <summary>
        /// Gets the type of a property file user interface
        /// </summary>
        public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.AzureStorageConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
