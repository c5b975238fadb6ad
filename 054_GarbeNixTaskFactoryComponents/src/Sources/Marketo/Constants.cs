namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    /// <summary>
    /// Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The component name
        /// </summary>
        public const string ComponentName = "TF Marketo Source";

        /// <summary>
        /// The component description
        /// </summary>
        public const string ComponentDescription = "Used to retrieve data from Marketo's Rest API's";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "MarketoConnection";

        /// <summary>
        /// The end point
        /// </summary>
        public const string EndPoint = "End Point";

        /// <summary>
        /// The selected end point
        /// </summary>
        public const string SelectedEndPoint = "Selected End Point";

        /// <summary>
        /// The end point parameters
        /// </summary>
        public const string EndPointParameters = "End Point Parameters";

        /// <summary>
        /// The root token path
        /// </summary>
        public const string RootTokenPath = "Root Token Path";

        /// <summary>
        /// The token path
        /// </summary>
        public const string TokenPath = "Token Path";

        /// <summary>
        /// The paging token variable
        /// </summary>
        public const string PagingTokenVariable = "Paging Token Variable";

        /// <summary>
        /// The paging token endpoint
        /// </summary>
        public const string PagingTokenEndpoint = "Paging Token Endpoint";

        /// <summary>
        /// The round trip pause in seconds
        /// </summary>
        public const string RoundTripPauseInSeconds = "Round Trip Pause In Seconds";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.MarketoSource.ico";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Marketo.MarketoSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
