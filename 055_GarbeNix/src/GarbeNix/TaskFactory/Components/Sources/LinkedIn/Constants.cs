/*
 * Holds the string constants for the LinkedIn source component: its display name and description,
 * its connection name, the names of its custom properties, and the icon resource and UI type names
 * used to register it.
 */
namespace GarbeNix.TaskFactory.Components.Sources.LinkedIn
{
    public class Constants
    {
        public const string ComponentName        = "TF LinkedIn Source";
        public const string ComponentDescription = "Used to retrieve data from LinkedIn API's";

        public const string ConnectionName     = "SOCIALOAUTHCONNECTION";

        /// <summary>
        /// End Point, Selected End Point, End Point Parameters, Root Token Path and Token Path are
        /// the same property names that the Marketo source writes as literals.
        /// </summary>
        public const string EndPoint           = "End Point";
        public const string SelectedEndPoint   = "Selected End Point";
        public const string EndPointParameters = "End Point Parameters";

        public const string RootTokenType      = "Root Token Type";
        public const string RootTokenPath      = "Root Token Path";
        public const string TokenPath          = "Token Path";

        public const string IconFile     = "GarbeNix.TaskFactory.Components.Resources.LinkedInSource.ico";
        public const string UITypeName   = "GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.LinkedInSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
