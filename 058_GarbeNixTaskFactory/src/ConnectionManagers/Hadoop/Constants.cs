namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
    /// <summary>
    /// Constants specific to hadoop file system and SSIS
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Gets the connection manager type
        /// </summary>
        public const string ConnectionTypeName = "HadoopConnectionManagerTF";

        /// <summary>
        /// Gets the property name for the username
        /// </summary>
        public const string UsernameProperty = "UserName" ;

        /// <summary>
        /// Gets the property name for the server host
        /// </summary>
        public const string ServerHostProperty = "ServerHost";

        /// <summary>
        /// Gets the user interface that will be used
        /// </summary>
        public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop.HadoopConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
