namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    /// <summary>
    /// Constants for the component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The name of the marketo source component
        /// </summary>
        public const string ComponentName = "TF Marketo Source";
        
        /// <summary>
        /// The description of the marketo source component
        /// </summary>
        public const string ComponentDescription = "Used to retrieve data from Marketo's Rest API's";

        /// <summary>
        /// The name of the marketo connection
        /// </summary>
        public const string ConnectionName = "MarketoConnection";

        /// <summary>
        /// The property name of the end point property in the marketo source component
        /// </summary>
        public const string EndPoint = "End Point";

        /// <summary>
        /// Property for the selected end point
        /// </summary>
        public const string SelectedEndPoint = "Selected End Point";

        /// <summary>
        /// The property storing the endpoint parameters
        /// </summary>
        public const string EndPointParameters = "End Point Parameters";

        /// <summary>
        /// The path to the token being used as the root JSON object
        /// </summary>
        public const string RootTokenPath = "Root Token Path";

        /// <summary>
        /// The token paths string
        /// </summary>
        public const string TokenPath = "Token Path";

        /// <summary>
        /// Property for the name of the package variable to store the paging token in
        /// </summary>
        public const string PagingTokenVariable = "Paging Token Variable";
        
        /// <summary>
        /// The property name of the paging token end point
        /// </summary>
        public const string PagingTokenEndpoint = "Paging Token Endpoint";

        /// <summary>
        /// Roundtrip pause between requests in seconds
        /// </summary>
        public const string RoundTripPauseInSeconds = "Round Trip Pause In Seconds";

        /// <summary>
        /// The icon file to use for the component
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.MarketoSource.ico";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Marketo.MarketoSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
