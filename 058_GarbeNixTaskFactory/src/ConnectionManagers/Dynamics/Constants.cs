/*
 * Holds the string constants for the Dynamics CRM connection manager: the UI type identity, the
 * connection type name, the Dts namespace, the discovery URL pattern, the live server host names,
 * and the names and format strings used to write query results as XML made of one resultset
 * element containing result elements.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public class Constants
    {
        #region USED REGARDLESS
        /// <summary>
        /// This is an assembly-qualified type name, so it resolves only if the type name, assembly
        /// name, version, culture and public key token all match the built UI assembly.
        /// </summary>
        public const string PROPERTY_FILE_UI_DESCRIPTION = "GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI.DynamicsConnectionManagerUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
        public const string CONNECTION_TYPE_NAME = "DynamicsCrmConnectionManager";
        public const string DTSNamespace = "www.microsoft.com/SqlServer/Dts";
        public const string DiscoveryServiceUrlFormatString2011 = "{0}/XRMServices/2011/Discovery.svc";
        #endregion

        #region USED BY BOTH 2011 & CRM4 

        // The live server URL for CRM 4.0 that corresponds to the root level
        // of the organization to which you want to connect.
        public const string LiveServerUrlCrm4 = "crm.dynamics.com";

        // The live server URL for CRM 5 that corresponds to the root level
        // of the organization to which you want to connect.
        public const string LiveServerUrl2011 = "dev.crm.dynamics.com";

        // The live server URL for Office 365
        public const string Office365ServerUrl = "disco.crm.dynamics.com";
        #endregion ////

        #region Fetch XML Names 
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
        /// {0} fills the morerecords attribute and {1} fills the paging-cookie attribute of the
        /// root element.
        /// </summary>
        public const string ResultSetXmlOpenTagFormat = "<" + ResultSetName + " morerecords=\"{0}\" paging-cookie=\"{1}\">";
        /// <summary>
        /// This is the same root tag with a third argument, {2}, written as the data-token
        /// attribute.
        /// </summary>
        public const string ResultSetXmlWithDataTokenOpenTagFormat = "<" + ResultSetName + " morerecords=\"{0}\" paging-cookie=\"{1}\" data-token=\"{2}\">";
        public const string ResultSetXmlCloseTag = "</" + ResultSetName + ">";

        public const string ResultXmlOpenTag = "<" + ResultName + ">";
        public const string ResultXmlCloseTag = "</" + ResultName + ">";

        public const string ResultValueXmlTagFormat = "<{0}>{1}</{0}>";
        /// <summary>
        /// The doubled braces print literal braces, so formatting with "contactid" and a Guid text
        /// gives "&lt;contactid&gt;{that Guid}&lt;/contactid&gt;".
        /// </summary>
        public const string ResultValueGuidXmlTagFormat = "<{0}>{{{1}}}</{0}>";
        /// <summary>
        /// {0} is the element name and is used for both tags, {1} and {2} fill the name and type
        /// attributes, and {3} is the id, wrapped in literal braces.
        /// </summary>
        public const string ResultValueEntityReferenceXmlTagFormat = "<{0} name=\"{1}\" type=\"{2}\">{{{3}}}</{0}>";
        /// <summary>
        /// zzz writes the UTC offset as signed hours and minutes with a colon, such as +02:00.
        /// </summary>
        public const string ResultValueDateTimeFormat = "yyyy-MM-ddTHH:mm:sszzz";
        /// <summary>
        /// Resolves to "/resultset/result", which selects each result element directly under the
        /// root.
        /// </summary>
        public const string ResultNodeXPath = "/" + ResultSetName + "/" + ResultName;
        #endregion
    }
}
