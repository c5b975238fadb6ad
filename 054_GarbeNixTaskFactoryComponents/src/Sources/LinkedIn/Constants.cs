/*
 * Holds, as compile-time constants, the display name and description, connection name, custom
 * property names, icon resource path and UI type name for a LinkedIn source component.
 */
using System;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Sources.LinkedIn
{
    public class Constants
    {
        public const string ComponentName = "TF LinkedIn Source";
        public const string ComponentDescription = "Used to retrieve data from LinkedIn API's";
        public const string ConnectionName = "SOCIALOAUTHCONNECTION";
        public const string EndPoint = "End Point";
        public const string SelectedEndPoint = "Selected End Point";
        public const string EndPointParameters = "End Point Parameters";
        public const string RootTokenType = "Root Token Type";
        public const string RootTokenPath = "Root Token Path";
        public const string TokenPath = "Token Path";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.LinkedInSource.ico";
        /// <summary>
        /// This is an assembly-qualified type name, so its version, culture and public key token
        /// must match the UI assembly that gets loaded, or the type cannot be resolved.
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.LinkedInSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
