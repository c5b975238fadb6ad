/*
 * Gathers, as compile-time string constants, the display name, description, connection name,
 * custom property names, embedded icon resource path and UI type name for a Twitter source
 * component, so the code reads them by name rather than repeating the literals.
 */
using System;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Sources.Twitter
{
    public class Constants
    {
        public const string ComponentName = "TF Twitter Source";
        public const string ComponentDescription = "Used to retrieve data from Twitter API's";
        public const string ConnectionName = "SOCIALOAUTHCONNECTION";

        public const string EndPoint = "End Point";
        public const string SelectedEndPoint = "Selected End Point";
        public const string EndPointParameters = "End Point Parameters";
        public const string RootTokenType = "Root Token Type";
        public const string RootTokenPath = "Root Token Path";
        public const string TokenPath = "Token Path";
        public const string NumberOfSecondsToPauseBetweenRoundTrips = "Number Of Seconds Between Round Trips";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.TwitterSource.ico";
        /// <summary>
        /// Assembly-qualified type name, so the UI class can be loaded by reflection from its
        /// separate assembly.
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Twitter.TwitterSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
