namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The end point
        /// </summary>
        public const string EndPoint = "End Point";

        /// <summary>
        /// The HTTP method
        /// </summary>
        public const string HttpMethod = "Http Method";

        /// <summary>
        /// The post body
        /// </summary>
        public const string PostBody = "Post Body";

        /// <summary>
        /// The content type
        /// </summary>
        public const string ContentType = "Content Type";

        /// <summary>
        /// The valid status codes
        /// </summary>
        public const string ValidStatusCodes = "Valid Status Codes";

        /// <summary>
        /// The execution timeout
        /// </summary>
        public const string ExecutionTimeout = "Execution Timeout";

        /// <summary>
        /// The number of retries
        /// </summary>
        public const string NumberOfRetries = "Number Of Retries";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "RestConnection";

        /// <summary>
        /// The component name
        /// </summary>
        public const string ComponentName = "TF REST Destination";

        /// <summary>
        /// The headers
        /// </summary>
        public const string Headers = "Headers";

        /// <summary>
        /// The replacement value pattern
        /// </summary>
        public const string ReplacementValuePattern = @"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}";

        /// <summary>
        /// The component description
        /// </summary>
        public const string ComponentDescription = "Sends data to a rest endpoint.";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.RestDestination.ico";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Rest.RestDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
