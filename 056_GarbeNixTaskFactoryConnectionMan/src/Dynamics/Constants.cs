/*
 * Holds the shared string constants for the CRM connection manager. These are the UI type name and
 * connection type name, the known online server host names, and the 2011 discovery endpoint
 * pattern. They also include the logical names used for activity party attributes and the format
 * strings that build a resultset/result XML document.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public class Constants
    {
        /// <summary>
        /// Assembly-qualified type name of the connection manager's UI class, given as type,
        /// assembly, version, culture and public key token.
        /// </summary>
        public const string PROPERTY_FILE_UI_DESCRIPTION = "GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI.DynamicsConnectionManagerUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        public const string CONNECTION_TYPE_NAME = "DynamicsCrmConnectionManager";
        public const string LiveServerUrlCrm4 = "crm.dynamics.com";
        public const string LiveServerUrl2011 = "dev.crm.dynamics.com";
        public const string Office365ServerUrl = "disco.crm.dynamics.com";

        public const string DiscoveryServiceUrlFormatString2011 = "{0}/XRMServices/2011/Discovery.svc";

        public const string EntityCollectionName = "EntityCollection";
        public const string ActivityIdName = "activityid";
        public const string ActivityPartyName = "activityparty";
        public const string AddressUsedName = "addressused";
        public const string AllPartiesName = "allparties";
        public const string ParticipationTypeMaskName = "participationtypemask";
        public const string PartyIdName = "partyid";
        public const string TypeName = "type";
        public const string ResultSetName = "resultset";
        public const string ResultName = "result";

        /// <summary>
        /// {0} is the more-records flag and {1} the paging cookie; the next format adds a data
        /// token as {2}.
        /// </summary>
        public const string ResultSetXmlOpenTagFormat = "<" + ResultSetName + " morerecords=\"{0}\" paging-cookie=\"{1}\">";
        public const string ResultSetXmlWithDataTokenOpenTagFormat = "<" + ResultSetName + " morerecords=\"{0}\" paging-cookie=\"{1}\" data-token=\"{2}\">";
        public const string ResultSetXmlCloseTag = "</" + ResultSetName + ">";
        public const string ResultXmlOpenTag = "<" + ResultName + ">";
        public const string ResultXmlCloseTag = "</" + ResultName + ">";
        public const string ResultValueXmlTagFormat = "<{0}>{1}</{0}>";
        /// <summary>
        /// The tripled braces write literal braces around the value, so ("accountid", g) gives
        /// "&lt;accountid&gt;{g}&lt;/accountid&gt;".
        /// </summary>
        public const string ResultValueGuidXmlTagFormat = "<{0}>{{{1}}}</{0}>";
        public const string ResultValueEntityReferenceXmlTagFormat = "<{0} name=\"{1}\" type=\"{2}\">{{{3}}}</{0}>";
        /// <summary>
        /// zzz appends the UTC offset as +hh:mm, so written values keep their offset.
        /// </summary>
        public const string ResultValueDateTimeFormat = "yyyy-MM-ddTHH:mm:sszzz";
        /// <summary>
        /// Expands to "/resultset/result", which selects each result element under the root
        /// element.
        /// </summary>
        public const string ResultNodeXPath = "/" + ResultSetName + "/" + ResultName;
    }
}
