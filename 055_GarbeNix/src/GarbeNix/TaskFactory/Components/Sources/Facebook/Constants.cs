/*
 * Holds the fixed strings for a Facebook source component: its display name and description, the
 * connection name it expects, the names of its configurable properties, the embedded icon resource
 * and the assembly-qualified type name of its editor UI.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Facebook
{
    public class Constants
    {
        public const string ComponentName = "TF Facebook Source";
        public const string ComponentDescription = "Used to retrieve data from Facebook API's";
        public const string ConnectionName = "SOCIALOAUTHCONNECTION";
        public const string EndPoint = "End Point";
        public const string SelectedEndPoint = "Selected End Point";
        /// <summary>
        /// Property names here must match the names the component and its UI read and write.
        /// </summary>
        public const string EndPointParameters = "End Point Parameters";
        public const string RootTokenPath = "Root Token Path";
        public const string TokenPath = "Token Path";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FacebookSource.ico";
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Facebook.FacebookSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

    }
}
