using System;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Sources.Twitter
{
    /// <summary>
    /// Holds the names of the component's custom properties and connection, so the metadata written
    /// at design time and the values read at run time share one key. Renaming a value breaks
    /// packages that already store the old name.
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// Component Name
        /// </summary>
        public const string ComponentName = "TF Twitter Source";

        /// <summary>
        /// Component Description
        /// </summary>
        public const string ComponentDescription = "Used to retrieve data from Twitter API's";

        /// <summary>
        /// Social Connection name
        /// </summary>
        public const string ConnectionName = "SOCIALOAUTHCONNECTION";

        /// <summary>
        /// Endpoint used to retrieve data from Social Media API
        /// </summary>
        public const string EndPoint = "End Point";

		/// <summary>
		/// End point selected
		/// </summary>
		public const string SelectedEndPoint = "Selected End Point";

        /// <summary>
        /// Parameters used when building the query string for the endpoint when retrieving data. 
        /// </summary>
        public const string EndPointParameters = "End Point Parameters";

		/// <summary>
		/// The json token type to use when unpacking the json object
		/// </summary>
		public const string RootTokenType = "Root Token Type";

        /// <summary>
        /// Json path used to root where to start collecting data from
        /// </summary>
        public const string RootTokenPath = "Root Token Path";

        /// <summary>
        /// The json path
        /// </summary>
        public const string TokenPath = "Token Path";

        /// <summary>
        /// Number of seconds to wait between round trips to retrieve data.
        /// </summary>
        public const string NumberOfSecondsToPauseBetweenRoundTrips = "Number Of Seconds Between Round Trips";
        
        /// <summary>
        /// Icon resources
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.TwitterSource.ico";
        
        /// <summary>
        /// UI Class
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Twitter.TwitterSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
