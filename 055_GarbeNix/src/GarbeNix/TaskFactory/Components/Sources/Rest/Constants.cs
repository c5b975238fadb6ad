/*
 * Holds the fixed strings the Rest source component uses: its display name and description, the
 * connection name, the strings that name each of its settings (endpoint, paging cursor, HTTP
 * method, headers, retries, timeouts and so on), plus an embedded icon resource name and the
 * assembly-qualified type name of its editor UI. Because these are const, each value is copied
 * into referencing code at compile time, so a change takes effect only after those assemblies are
 * rebuilt.
 */
using System;
using System.Linq;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class Constants
    {
        public const string ComponentName = "TF Rest Source";
        public const string ComponentDescription = "Used to retrieve data from Rest API's";

        public const string ConnectionName = "RestConnection";

        public const string EndPoint = "End Point";
        public const string EndPointParameters = "End Point Parameters";

        public const string RootTokenPath = "Root Token Path";
        public const string TokenPath = "Token Path";

        public const string AuthenticationResultsMappingStep = "Authentication Results Mapping Step";

        public const string ResultsFormat = "Results Format";

        public const string ResultSetCursorTokenPath = "Result Set Cursor Token Path";
        /// <summary>
        /// The stored text differs from the constant's name, so anything keyed by this value uses
        /// "Cursor Query String Parameter".
        /// </summary>
        public const string ResultSetQueryStringParameter = "Cursor Query String Parameter";
        public const string ResultSetCursorFinishedValue = "Result Set Cursor Finished Value";
        public const string ShowAdvancedSettingsInUi = "Show Advanced Settings In UI";

        public const string HttpMethod = "Http Method";
        public const string PostData = "Post Data";
        public const string ContentType = "Content Type";

        public const string IsCursorUrlBased = "Is Cursor Url Based";

        public const string Headers = "Headers";

        public const string XmlNamespaces = "Xml Namespaces";

        public const string ExecutionTimeout = "Execution Timeout";

        public const string RoundTripPauseInSeconds = "Round Trip Pause In Seconds";

        public const string ErrorResponsePath = "Error Response Path";

        public const string NumberOfRetries = "Number Of Retries";

        public const string CookiesContainerVariable = "Cookies Container Variable";

        /// <summary>
        /// Names an embedded manifest resource, so it must match that resource's full dotted name
        /// inside the assembly.
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.RestSource.ico";
        /// <summary>
        /// As an assembly-qualified name, it resolves only against an assembly with exactly this
        /// name, version, culture and public key token.
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Rest.RestSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
