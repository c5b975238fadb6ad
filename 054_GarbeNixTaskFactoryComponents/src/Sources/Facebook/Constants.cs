/*
 * Supplies the Facebook source component's display text, icon resource and UI type, the name of
 * the runtime connection it looks up, and the custom-property keys it uses. FacebookSource uses
 * these same strings when it creates its metadata and again when it reads that metadata back
 * during validation and execution.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using GarbeNix.TaskFactory.ConnectionManagers;

namespace GarbeNix.TaskFactory.Components.Sources.Facebook
{
    public class Constants
    {
        public const string ComponentName = "TF Facebook Source";
        public const string ComponentDescription = "Used to retrieve data from Facebook API's";
        /// <summary>
        /// SetupComponent creates the connection slot under this name and AcquireConnections looks
        /// it up by the same string, so both must agree.
        /// </summary>
        public const string ConnectionName = "SOCIALOAUTHCONNECTION";
        public const string EndPoint = "End Point";
        public const string SelectedEndPoint = "Selected End Point";
        public const string EndPointParameters = "End Point Parameters";
        public const string RootTokenPath = "Root Token Path";
        /// <summary>
        /// Set on each output column, not on the component: each column's value selects the JSON
        /// token that fills it.
        /// </summary>
        public const string TokenPath = "Token Path";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FacebookSource.ico";
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Facebook.FacebookSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
