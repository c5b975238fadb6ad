namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// Constants for the rest destination component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The property name to store the endpoint in
        /// </summary>
        public const string EndPoint = "End Point";

        /// <summary>
        /// The http method to use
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
        /// The number of retries when an error occurs
        /// </summary>
        public const string NumberOfRetries = "Number Of Retries";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "RestConnection";

        /// <summary>
        /// The display name for the component
        /// </summary>
        public const string ComponentName = "TF REST Destination";

        /// <summary>
        /// The custom http headers to write to the request
        /// </summary>
        public const string Headers = "Headers";

        /// <summary>
        /// The regular expression used to identify a replacement value section
        /// </summary>
        public const string ReplacementValuePattern = @"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}";

        /// <summary>
        /// Name of the property that stores the cookie container variable
        /// </summary>
        public const string CookiesContainerVariable = "Cookies Container Variable";

        /// <summary>
        /// The description of the component
        /// </summary>
        public const string ComponentDescription = "Sends data to a rest endpoint.";

        /// <summary>
        /// Icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.RestDestination.ico";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Rest.RestDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
