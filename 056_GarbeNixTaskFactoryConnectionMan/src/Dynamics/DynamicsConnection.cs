/*
 * Connects to a Dynamics server and runs record, metadata and fetch operations against it. For CRM
 * 4.0 it uses three web-service proxies itself; for every other version it hands each call to a
 * DynamicsConnection2011 instance. Settings come from individual properties or from a
 * semicolon-delimited connection string, and Connect must run first: most public record, metadata
 * and fetch methods check IsConnected and throw otherwise. Entity metadata, state codes, picklist
 * codes, type-code maps and fetched rows are cached lazily per entity, keyed by logical name.
 * Close discards these caches and the proxies unless ReuseSameConnection is set. Creates, updates
 * and deletes for a few entities and attributes become dedicated requests instead of the generic
 * create, update or delete.
 */
using System;
using System.Linq;
using System.Text;
using System.Web.Services.Protocols;
using GarbeNix.TaskFactory.Dynamics.CRMDiscoveryService;
using GarbeNix.TaskFactory.Dynamics.CRMService;
using GarbeNix.TaskFactory.Dynamics.MetadataService;
using System.Net;
using System.Xml;
using System.Collections;
using System.Reflection;
using System.Diagnostics;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Connection Manager for Dynamics
    /// </summary>
    public class DynamicsConnection
    {
        /// <summary>
        /// Holds addition entities that should not be filtered
        /// </summary>
        internal static string[] ShouldIncludeList = new string[] { "activitymimeattachment",
                                                                         "campaignactivityitem",
                                                                         "campaignitem",
                                                                         "listmember",
                                                                         "stringmap",
                                                                         "activityparty"
                                                                    };

        /// <summary>
        /// Hashtable containing the activity party types as defined in Dynamics CRM:
        /// This hashtable is used to filter activity party by their type, to construct a list of parties per type
        /// </summary>
        private static Dictionary<String, int> _activityPartyTypeDictionary = new Dictionary<string, int>()
        {
            {"sender", 1},
            {"from", 1},
            {"to", 2},
            {"cc", 3},
            {"bcc", 4},
            {"requiredattendees", 5},
            {"optionalattendees", 6},
            {"organizer", 7},
            {"regarding", 8},
            {"owner", 9},
            {"resource", 10},
            {"resources", 10},
            {"customer", 11},
            {"customers", 11},
            {"partner", 12},
            {"partners", 12}
        };



        /// <summary>
        /// List of deployment types currently supported by the Dynamics connection
        /// </summary>
        public enum ServerTypeEnum
        {
            /// <summary>
            /// Premise Deployment
            /// </summary>
            Premise,
            /// <summary>
            /// Live Deployment
            /// </summary>
            Live,
            /// <summary>
            /// Hosted Deployment
            /// </summary>
            Hosted,
            /// <summary>
            /// Office 365
            /// </summary>
            [System.ComponentModel.Description("Office 365")]
            Office365
        };

        /// <summary>
        /// This enum helps to access our private fields
        /// </summary>
        public enum ServiceTypeEnum
        {
            /// <summary>
            /// Numbering starts at 1, so default(ServiceTypeEnum), which is 0, matches no member
            /// and falls into the throwing default case of GetServiceObject's switch.
            /// </summary>
            CrmService = 1,
            MetadataService,
            DiscoveryService
        };

        /// <summary>
        /// This enum specify the Dynamics version currently supported by the Dynamics connection
        /// </summary>
        public enum VersionEnum
        {
            /// <summary>
            /// Dynamics 4.0
            /// </summary>
            [System.ComponentModel.Description("CRM 4.0")]
            Crm4,
            /// <summary>
            /// Dynamics 2011
            /// </summary>
            [System.ComponentModel.Description("CRM 2011")]
            Crm2011,
            /// <summary>
            /// Dynamics 2013
            /// </summary>
            [System.ComponentModel.Description("CRM 2013")]
            Crm2013,
            /// <summary>
            /// Dynamics 2015
            /// </summary>
            [System.ComponentModel.Description("CRM 2015")]
            Crm2015,
            /// <summary>
            /// Dynamics 2016
            /// </summary>
            [System.ComponentModel.Description("CRM 2016")]
            Crm2016
        };
        /// <summary>
        /// The sign-in address and form data are filled by ConnectToHostedServer and
        /// ConnectToLiveServer. The live path has LiveIDLoginManager write both through ref
        /// arguments.
        /// </summary>
        private string _navigateData = string.Empty;
        private string _navigateUrl = string.Empty;
        private string _organizationName = string.Empty;
        private string _proxyHost = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _proxyUser = string.Empty;
        /// <summary>
        /// Defaults to true, so Close leaves the proxies and every cache in place unless a caller
        /// sets this to false.
        /// </summary>
        private bool _reuseSameConnection = true;
        private string _serverHost = string.Empty;
        private string _serverPassword = string.Empty;
        /// <summary>
        /// Held in seconds: ConnectToCrm4 multiplies it by 1000 for the proxies. The default of 100
        /// also serves as the keep-current value in HydrateConnectionStringFromProperties.
        /// </summary>
        private int _serverTimeout = 100;
        private string _serverUser = string.Empty;

        // This field is a "shortcut" to the real connection string.
        //  If this has a value in it, we will use this value
        internal string _connectionString = string.Empty;

        /// <summary>
        /// Attribute names that UpdateRecordOnCrm turns into separate follow-up requests after the
        /// plain update, run in this array order. IsAttributeUpdateable reports exactly these names
        /// (lower-cased) as updateable.
        /// </summary>
        private static string[] customUpdateEntities = new string[] { "statecode", "ownerid",
                                                                        "parentsystemuserid",
                                                                        "businessunitid",
                                                                        "parentbusinessunitid"
                                                                    };


        /// <summary>
        /// Store the entity name and its cached results; helps to avoid connecting to the server multiple times for common tasks
        /// </summary>
        internal class EntityCache
        {
            /// <summary>
            /// Store attribute codes; they are later used with code conversions
            /// 
            /// </summary>
            public Dictionary<string, Dictionary<string, int>> CodeDictionary = new Dictionary<string, Dictionary<string, int>>();
            /// <summary>
            /// One Hashtable per fetched record, mapping each child element name to its XmlElement.
            /// GetDataForEntity fills it with every page of the entity's rows, and it stays until
            /// the whole cache is dropped.
            /// </summary>
            public Hashtable[] Data;
            /// <summary>
            /// A set of the entity's primary-key Guids built from Data by DoesEntityHaveId. Only
            /// the keys matter; every value is null.
            /// </summary>
            public Hashtable Ids;
            /// <summary>
            /// Hold the entity metadata
            /// </summary>
            public object Metadata;
            /// <summary>
            /// The entity's logical name, which is also the key under which
            /// GetOrCreateEntityDictionary stores this cache.
            /// </summary>
            public string Name;
            /// <summary>
            /// The primary-key attribute name. Update, delete, upsert and DoesEntityHaveId use it
            /// to read the record id from an entity or a fetched row.
            /// </summary>
            public string PrimaryKey;
            /// <summary>
            /// Maps each state option value, as text, to its invariant name (for example "1" to the
            /// name the server gives option 1). It is filled on first use by
            /// GetListOfStateCodesFromEntity.
            /// </summary>
            public Dictionary<string, string> StateCode;
        };

        /// <summary>
        /// This custom class let us interscet those web method calls where error message is embeded in the exception detail's xml.
        ///  It grabs that message and throws it as a generic exception which is much easier to deal with.
        /// </summary>
        private class CrmServiceWrapper : CrmService
        {
            /// <summary>
            /// Always throws. The new exception's message is the SOAP fault's detail XML, and the
            /// SoapException itself is not attached as the inner exception.
            /// </summary>
            private void _ThrowException(SoapException exception)
            {
                throw (new System.Exception(exception.Detail.InnerXml));
            }

            /// <summary>
            /// Declared without override, so this hides the base Execute. It runs only when the
            /// call is made through a CrmServiceWrapper-typed reference, which is why _service has
            /// that type and the custom create and delete helpers cast GetServiceObject's result to
            /// it. Exceptions other than SoapException pass through unchanged.
            /// </summary>
            public Response Execute(Request Request)
            {
                Response ret = null;
                try
                {
                    ret = base.Execute(Request);
                }
                catch (SoapException exp)
                {
                    _ThrowException(exp);
                }
                // Reached only on success, because _ThrowException never returns. The compiler
                // cannot see that, so ret must be initialised first.
                return (ret);
            }
            /// <summary>
            /// Same fault translation as Execute, for fetch queries; the result is the server's
            /// result-set XML as a string.
            /// </summary>
            public string Fetch(string fetchXml)
            {
                string ret = string.Empty;
                try
                {
                    ret = base.Fetch(fetchXml);
                }
                catch (SoapException exp)
                {
                    _ThrowException(exp);
                }
                return (ret);
            }
        };

        /// <summary>
        /// This custom class let us interscet those web method calls where error message is embeded in the exception detail's xml.
        ///  It grabs that message and throws it as a generic exception which is much easier to deal with.
        /// </summary>
        private class MetadataServiceWrapper : MetadataService
        {
            private void _ThrowException(SoapException exception)
            {
                throw (new System.Exception(exception.Detail.InnerXml));
            }

            /// <summary>
            /// Same fault translation for the metadata proxy; GetOrCreateEntityDictionary,
            /// GetEntityAttributes and the state-code lookups go through this method.
            /// </summary>
            public MetadataServiceResponse Execute(MetadataServiceRequest Request)
            {
                MetadataServiceResponse ret = null;
                try
                {
                    ret = base.Execute(Request);
                }
                catch (SoapException exp)
                {
                    _ThrowException(exp);
                }
                return (ret);
            }
        };
        /// <summary>
        /// Copied by ConnectToCrm4 into UnsafeAuthenticatedConnectionSharing on all three proxies;
        /// when true it also puts them in one connection group named "default".
        /// </summary>
        private bool _connectionSharing;
        //Whether Dynamics service is live or premise

        //Specify premise deployment type
        private ServerTypeEnum _depType;
        //Work with specfic dynamics version

        //Specify Dynamics version: 4.0 or Dynamics 2011
        private VersionEnum _version;
        /// <summary>
        /// ConnectToCrm4 creates the three CRM 4.0 proxies together, and they are disposed and
        /// nulled together, both on a failed connect and in Close. So whenever _service is
        /// non-null, the other two are as well.
        /// </summary>
        private CrmDiscoveryService _discoService;
        /// <summary>
        /// Entity caches keyed by logical name, built lazily by GetOrCreateEntityDictionary. Close
        /// resets this to null when connections are not reused.
        /// </summary>
        private Dictionary<string, EntityCache> _entityHashTable;
        /// <summary>
        /// Maps type codes to entity names and is filled once by GetEntityFromTypeCode. It lives
        /// until Close clears it.
        /// </summary>
        private Dictionary<int, string> _entityTypeCode;
        private MetadataServiceWrapper _metadataService;
        /// <summary>
        /// Organization details from the last discovery request. GetOrganizationDetail matches
        /// against them, and GetOrganizations lists their friendly names.
        /// </summary>
        private OrganizationDetail[] _organizations;

        private int _proxyPort;
        private CrmServiceWrapper _service;
        /// <summary>
        /// Created by Connect for every version other than Crm4. Its presence alone makes
        /// IsConnected true, and most public methods forward to it for those versions.
        /// </summary>
        private DynamicsConnection2011 _connection2011;
        /// <summary>
        /// ExecuteFetch passes this attribute type to AttachPartyList; fetched columns of this type
        /// get their party lists filled in from activityparty rows.
        /// </summary>
        private const int PARTY_TYPE_ATTRIBUTE = 11;
        /// <summary>
        /// Format shared by the custom create and delete helpers; for example, a missing listid
        /// gives "Property 'listid' was not found.".
        /// </summary>
        private const string ERROR_MESSAGE_PROPERTY_NOT_FOUND = "Property '{0}' was not found.";

        /// <summary>
        ///   Whether authenticated connections are shared between requests.
        /// </summary>
        public bool UseConnectionSharing
        {
            get { return _connectionSharing; }
            set { _connectionSharing = value; }
        }

        /// <summary>
        /// Getter for our connection string. Assemble each of our properties using a delimited list to make
        ///  our "super" connection string look pretty
        /// </summary>
        public string ConnectionString
        {
            get
            {
                // Built from the current property values, not from _connectionString. Both enums
                // are written as integers: ServerType Premise becomes 0 and CRMVersion Crm2011
                // becomes 1, which matches the integer reads in
                // HydrateConnectionStringFromProperties. Both passwords are included as plain
                // values.
                return String.Format("ServerType={0};ServerHost={1};ServerUser={2};OrganizationName={3};ServerTimeout={4};ReuseSameConnection={5};UseConnectionSharing={6};ProxyHost={7};ProxyPort={8};ProxyUser={9};ServerPassword={10};ProxyPassword={11};CRMVersion={12}",
                                                (int)ServerType, ServerHost, ServerUser, OrganizationName, ServerTimeout,
                                                ReuseSameConnection, UseConnectionSharing, ProxyHost, ProxyPort, ProxyUser, ServerPassword, ProxyPassword, (int)CRMVersion);
            }
            set
            {
                // A null string becomes empty. The hydrate call then passes only keep-current
                // arguments, so a non-empty string overwrites each property it names and an empty
                // string changes nothing.
                _connectionString = value;
                if (_connectionString == null)
                {
                    _connectionString = "";
                }
                HydrateConnectionStringFromProperties(ServerTypeEnum.Premise, "", "", "", "", 100, true, false, "", 0, "", "");
            }
        }

        /// <summary>
        ///   Property that specifies whether Dynamics is a live, premise, hosted or Office 365 deployment
        /// </summary>
        public ServerTypeEnum ServerType
        {
            get { return _depType; }
            set { _depType = value; }
        }

        /// <summary>
        ///   Property that specifies the Dynamics version: Dynamics 4.0 or 2011
        /// </summary>
        public VersionEnum CRMVersion
        {
            get { return _version; }
            set { _version = value; }
        }

        /// <summary>
        /// The organization in Dynamics that you wish to work with
        /// </summary>
        public string OrganizationName
        {
            get { return _organizationName; }
            set { _organizationName = value; }
        }

        /// <summary>
        /// The host that you are using for proxy
        /// </summary>
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        /// <summary>
        /// The proxy password
        /// </summary>
        public string ProxyPassword
        {
            get { return _proxyPassword; }
            set { _proxyPassword = value; }
        }

        /// <summary>
        /// The port number for the proxy
        /// </summary>
        public int ProxyPort
        {
            // Passed to WebProxy together with ProxyHost. The value 0 is the keep-current value in
            // HydrateConnectionStringFromProperties.
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        /// <summary>
        /// The user name for the proxy
        /// </summary>
        public string ProxyUser
        {
            get { return _proxyUser; }
            set { _proxyUser = value; }
        }

        /// <summary>
        ///   When set, Close keeps the current connection and the cached metadata so they can be reused.
        /// </summary>
        public bool ReuseSameConnection
        {
            get { return _reuseSameConnection; }
            set { _reuseSameConnection = value; }
        }

        /// <summary>
        /// The host containing the server
        /// </summary>
        public string ServerHost
        {
            get { return _serverHost; }
            set { _serverHost = value; }
        }

        /// <summary>
        /// Password for login to the server
        /// </summary>
        public string ServerPassword
        {
            get { return _serverPassword; }
            set { _serverPassword = value; }
        }

        /// <summary>
        /// How long can we wait on calls before timing out
        /// </summary>
        public int ServerTimeout
        {
            get { return _serverTimeout; }
            set { _serverTimeout = value; }
        }


        /// <summary>
        /// Username for login to the server
        /// </summary>
        public string ServerUser
        {
            get { return _serverUser; }
            set { _serverUser = value; }
        }
        /// <summary>
        /// Returns the first discovered organization whose friendly name equals OrganizationName,
        /// ignoring case, and throws when none matches. It needs _organizations, which the connect
        /// path has just filled from discovery.
        /// </summary>
        private OrganizationDetail GetOrganizationDetail()
        {
            OrganizationDetail org = null;
            foreach (OrganizationDetail detail in _organizations)
            {
                if (detail.FriendlyName.Equals(OrganizationName, StringComparison.OrdinalIgnoreCase))
                {
                    org = detail;
                    break;
                }
            }
            if (org == null)
                throw new Exception(string.Format("Invalid organization of '{0}' was defined", OrganizationName));
            return org;
        }

        /// <summary>
        ///   Return the list of organizations where our current user has permissions.
        /// </summary>
        /// <returns>Array of organization names</returns>
        public string[] GetOrganizations()
        {
            // For Crm4 this returns the friendly names from the last discovery, or an empty array
            // if none has run. Other versions delegate, so _connection2011 must already exist.
            // There is no connection check here.
            var orgs = new ArrayList();

            if (CRMVersion == VersionEnum.Crm4)
            {
                if (_organizations != null)
                {
                    foreach (OrganizationDetail detail in _organizations)
                    {
                        orgs.Add(detail.FriendlyName);
                    }
                }
            }
            else
            {
                return _connection2011.GetOrganizations();
            }

            return (string[])orgs.ToArray(typeof(string));
        }

        /// <summary>
        /// Premise path: discovery goes over http to the AD endpoint with Windows credentials. It
        /// retrieves the organization list, then points the CRM and metadata proxies at the chosen
        /// organization's service URLs.
        /// </summary>
        private void ConnectToPremiseServer()
        {
            _discoService.Url = FormatURL(string.Format("{0}/mscrmservices/2007/AD/CrmDiscoveryService.asmx", ServerHost));
            // An empty ServerUser makes all three proxies authenticate as the current process
            // identity; any other value switches them to the explicit credential built below.
            _metadataService.UseDefaultCredentials = _discoService.UseDefaultCredentials = _service.UseDefaultCredentials = string.IsNullOrEmpty(ServerUser);
            if (!_service.UseDefaultCredentials)
            {
                // "CORP\svcuser" yields domain "CORP" and user "svcuser", and "svcuser" alone
                // yields an empty domain. Three or more segments match neither case, so both stay
                // empty.
                var newValues = ServerUser.Split('\\');
                string domain = string.Empty, user = string.Empty;
                switch (newValues.Length)
                {
                    case (1):
                        user = newValues[0];
                        break;
                    case (2):
                        domain = newValues[0];
                        user = newValues[1];
                        break;
                }



                // One NetworkCredential instance is shared by all three proxies, carrying
                // ServerPassword and the split user and domain.
                _service.Credentials = _metadataService.Credentials = _discoService.Credentials = new NetworkCredential(user, ServerPassword, domain);
            }

            // Discovery has to run first, because both the organization's unique name and its
            // service URLs come from this response.
            var request = new RetrieveOrganizationsRequest();
            var response = (RetrieveOrganizationsResponse)_discoService.Execute(request);
            _organizations = response.OrganizationDetails;

            // The token is attached before it is filled. Because it is the same object, setting
            // OrganizationName on it afterwards still reaches _service. Without an
            // OrganizationName, the proxies keep their preset URLs and the token has no
            // organization name.
            var crmAuth = new GarbeNix.TaskFactory.Dynamics.CRMService.CrmAuthenticationToken {AuthenticationType = GarbeNix.TaskFactory.Dynamics.CRMService.AuthenticationType.AD};
            _service.CrmAuthenticationTokenValue = crmAuth;
            if (!string.IsNullOrEmpty(_organizationName))
            {
                OrganizationDetail org = GetOrganizationDetail();
                // The match is made on the friendly name, but the token receives the detail's
                // OrganizationName, which can differ from what the user typed.
                crmAuth.OrganizationName = org.OrganizationName;
                _service.Url = org.CrmServiceUrl;
                _metadataService.Url = org.CrmMetadataServiceUrl;
            }

        }

        /// <summary>
        /// Hosted path: discovery defaults to https, and the user name and password travel inside
        /// the discovery requests rather than as proxy credentials. A CRM ticket obtained for the
        /// organization authenticates the later calls.
        /// </summary>
        private void ConnectToHostedServer()
        {
            _discoService.Url = FormatURL(string.Format("{0}/mscrmservices/2007/SPLA/CrmDiscoveryService.asmx", ServerHost), "https");
            var request = new RetrieveOrganizationsRequest
            {
                UserId = ServerUser,
                Password = ServerPassword
            };
            var response = (RetrieveOrganizationsResponse)_discoService.Execute(request);
            _organizations = response.OrganizationDetails;

            var crmAuth = new GarbeNix.TaskFactory.Dynamics.CRMService.CrmAuthenticationToken {AuthenticationType = GarbeNix.TaskFactory.Dynamics.CRMService.AuthenticationType.Spla};
            _service.CrmAuthenticationTokenValue = crmAuth;

            if (!string.IsNullOrEmpty(OrganizationName))
            {
                OrganizationDetail org = GetOrganizationDetail();

                // A second discovery call exchanges the same user name and password for a CRM
                // ticket scoped to the matched organization.
                var retrieveTicketRequest = new RetrieveCrmTicketRequest
                {
                    OrganizationName = org.OrganizationName,
                    UserId = ServerUser,
                    Password = ServerPassword
                };
                var retrieveTicketResponse = (RetrieveCrmTicketResponse)_discoService.Execute(retrieveTicketRequest);
                // The organization name in the token comes from the ticket response, not from the
                // earlier list.
                crmAuth.OrganizationName = retrieveTicketResponse.OrganizationDetail.OrganizationName;
                crmAuth.CrmTicket = retrieveTicketResponse.CrmTicket;

                _service.Url = org.CrmServiceUrl;
                _metadataService.Url = org.CrmMetadataServiceUrl;

                // Only the host of the organization's service URL is kept, and "signin.aspx" is
                // appended under https to form the sign-in address.
                _navigateUrl = string.Format("https://{0}/signin.aspx", new Uri(org.CrmServiceUrl).Host);
                // User name and password are placed into the form-field string as given, without
                // URL encoding.
                _navigateData = string.Format("txtUserName={0}&txtPassword={1}", ServerUser, ServerPassword);
            }
        }

        /// <summary>
        /// Live path: it fetches the server's policy, logs on to get a passport ticket, and uses
        /// that ticket both to list organizations and to obtain the organization's CRM ticket.
        /// </summary>
        private void ConnectToLiveServer()
        {
            // Replace edits the generated default host inside each proxy's preset URL. That works
            // because ConnectToCrm4 created fresh proxies just before this runs, so the URLs still
            // hold their defaults.
            _service.Url = _service.Url.Replace("crm.dynamics.com", ServerHost);
            _metadataService.Url = _metadataService.Url.Replace("crm.dynamics.com", ServerHost);
            _discoService.Url = _discoService.Url.Replace("crm.dynamics.com", ServerHost);

            // The policy returned here is passed to Logon, so this request must precede the logon.
            var policyResponse = (RetrievePolicyResponse)_discoService.Execute(new RetrievePolicyRequest());

            var passportTicket = string.Empty;
            // The login manager is disposed once the ticket and the navigation data have been
            // read; ServerTimeout is passed on to it unchanged, in seconds.
            using (var manager = new LiveIDLoginManager())
            {
                passportTicket = manager.Logon(ServerUser, ServerPassword, ServerHost, policyResponse.Policy, "Production", ServerTimeout);
                manager.GetNavigationData(string.Empty, string.Empty, ref _navigateUrl, ref _navigateData);
            }

            // The same passport ticket is used twice: here to list organizations, and below to
            // request the organization's CRM ticket.
            var request = new RetrieveOrganizationsRequest { PassportTicket = passportTicket };
            var response = (RetrieveOrganizationsResponse)_discoService.Execute(request);
            _organizations = response.OrganizationDetails;

            var crmAuth = new GarbeNix.TaskFactory.Dynamics.CRMService.CrmAuthenticationToken {AuthenticationType = GarbeNix.TaskFactory.Dynamics.CRMService.AuthenticationType.Passport};
            _service.CrmAuthenticationTokenValue = crmAuth;
            if (!string.IsNullOrEmpty(OrganizationName))
            {
                OrganizationDetail org = GetOrganizationDetail();
                var retrieveTicketRequest = new RetrieveCrmTicketRequest
                {
                    OrganizationName = org.OrganizationName,
                    PassportTicket = passportTicket
                };
                var retrieveTicketResponse = (RetrieveCrmTicketResponse)_discoService.Execute(retrieveTicketRequest);
                crmAuth.OrganizationName = retrieveTicketResponse.OrganizationDetail.OrganizationName;
                crmAuth.CrmTicket = retrieveTicketResponse.CrmTicket;

                _service.Url = org.CrmServiceUrl;
                _metadataService.Url = org.CrmMetadataServiceUrl;
            }

        }

        /// <summary>
        /// Do we have a working IOrganizationService?
        /// </summary>
        /// <returns>True if there's a valid IOrganizationService, otherwise false</returns>
        public bool IsConnected()
        {
            // True as soon as either the later-version connection or the CRM 4.0 proxy exists; it
            // does not contact the server and does not look at CRMVersion.
            if (_connection2011 == null && _service == null)
                return false;
            return true;
        }

        /// <summary>
        /// make sure that parameter is valid
        /// </summary>
        /// <returns></returns>
        private string CheckForValidOrganization()
        {
            // Returns an error message when OrganizationName is null or empty, and an empty string
            // when there is nothing to report.
            if (string.IsNullOrEmpty(OrganizationName))
            {
                return "The organization name cannot be empty";
            }
            return string.Empty;
        }


        internal static string FormatURL(string host)
        {
            return (FormatURL(host, "http"));
        }

        internal static string FormatURL(string host, string prefix)
        {
            var sb = new StringBuilder(host);
            if (!host.StartsWith("http"))
            {
                sb.Insert(0, prefix + "://");
            }
            return sb.ToString();
        }

        /// <summary>
        /// Creates the three CRM 4.0 proxies and gives them shared settings before the
        /// deployment-specific branch runs, since every branch starts by calling the discovery
        /// proxy. The branch's CRM token is then copied into the metadata proxy's token type.
        /// </summary>
        private void ConnectToCrm4()
        {
            _service = new CrmServiceWrapper();
            _metadataService = new MetadataServiceWrapper();
            _discoService = new CrmDiscoveryService();

            try
            {
                _metadataService.UserAgent = _discoService.UserAgent = _service.UserAgent = "TF Dynamics Connection";

                // Proxy timeouts are in milliseconds, so a ServerTimeout of 100 seconds becomes
                // 100000.
                _metadataService.Timeout = _discoService.Timeout = _service.Timeout = ServerTimeout*1000;

                _metadataService.PreAuthenticate = _discoService.PreAuthenticate = _service.PreAuthenticate = true;

                // When sharing is on, all three proxies join the same connection group, named
                // "default".
                _metadataService.UnsafeAuthenticatedConnectionSharing = _discoService.UnsafeAuthenticatedConnectionSharing = _service.UnsafeAuthenticatedConnectionSharing = UseConnectionSharing;

                if (UseConnectionSharing)
                    _metadataService.ConnectionGroupName = _discoService.ConnectionGroupName = _service.ConnectionGroupName = "default";

                // A web proxy is set only when ProxyHost is given. An empty ProxyUser makes the
                // proxy use the process's default credentials; otherwise ProxyUser and
                // ProxyPassword are used without a domain.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    var proxy = new WebProxy(ProxyHost, ProxyPort);
                    if (string.IsNullOrEmpty(ProxyUser))
                    {
                        proxy.UseDefaultCredentials = true;
                    }
                    else
                    {
                        proxy.Credentials = new NetworkCredential(ProxyUser, ProxyPassword);
                    }

                    // The same WebProxy instance is shared by all three proxies.
                    _service.Proxy = _metadataService.Proxy = _discoService.Proxy = proxy;
                }

                // Only Premise, Live and Hosted have a CRM 4.0 path; Office365 and any other value
                // throw here, and the catch below disposes the proxies.
                switch (ServerType)
                {
                    case (ServerTypeEnum.Premise):
                        ConnectToPremiseServer();
                        break;
                    case (ServerTypeEnum.Live):
                        ConnectToLiveServer();
                        break;
                    case (ServerTypeEnum.Hosted):
                        ConnectToHostedServer();
                        break;
                    default:
                        throw new System.Exception("Unhandled deployment type.");
                }

                // When we authenticate the CRM service, we seem to use
                //  different object types, so to be safe, we'll just
                //  copy the data from one into the other
                var metaAuth = new GarbeNix.TaskFactory.Dynamics.MetadataService.CrmAuthenticationToken
                {
                    AuthenticationType = _service.CrmAuthenticationTokenValue.AuthenticationType,
                    OrganizationName = _service.CrmAuthenticationTokenValue.OrganizationName,
                    CrmTicket = _service.CrmAuthenticationTokenValue.CrmTicket
                };
                // The metadata proxy has its own token type, so the authentication type,
                // organization name and ticket are copied after the branch has filled the CRM
                // token. Later changes to the CRM token do not reach this copy.
                _metadataService.CrmAuthenticationTokenValue = metaAuth;
            }
            catch (System.Exception)
            {
                // Any failure disposes and nulls all three proxies, so IsConnected returns false
                // and a later Connect starts from scratch. The bare throw rethrows the original
                // exception.
                _service.Dispose();
                _service = null;
                _metadataService.Dispose();
                _metadataService = null;
                _discoService.Dispose();
                _discoService = null;
                throw;
            }
        }

        /// <summary>
        /// This method will attempt to connect to the server and will store a valid CrmService
        ///  object that can be used between calls. For efficiency and subsequent requests, we are trying
        ///  to use the same connection. Dynamics SDK doesn't work cleanly with the concept of connection
        ///  pooling and sharing because Dynamics depends on the CookieContainer object.
        /// </summary>
        public void Connect()
        {
            // An existing connection is kept as is. To apply changed settings, call Close with
            // ReuseSameConnection false before connecting again.
            if (IsConnected()) return;

            if (CRMVersion == VersionEnum.Crm4)
            {
                ConnectToCrm4();
            }
            else
            {
                // This instance is handed to the later-version connection, which does the actual
                // connect for every version other than Crm4.
                _connection2011 = new DynamicsConnection2011(this);
                try
                {
                    _connection2011.Connect();
                }
                catch
                {
                    // Cleared on failure so IsConnected does not report a connection that never
                    // completed.
                    _connection2011 = null;
                    throw;
                }
            }
        }

        /// <summary>
        /// Create the entity object that matches the Dynamics version in use.
        /// </summary>
        /// <param name="name">Name of the entity</param>
        /// <returns>Object of the selected entity</returns>
        public IDynamicsEntity CreateEntityObject(string name)
        {
            // Crm4 entities are built standalone; later-version entities receive this connection
            // as well.
            return CRMVersion == VersionEnum.Crm4 ? (IDynamicsEntity)new DynamicsEntity(name) : new DynamicsEntity2011(name, this);
        }

        public ExecuteMultipleAction GetCreateEntityAction(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            // Batch actions exist only for later versions. For Crm4 this and the three methods
            // below return null, so callers must handle null.
            return CRMVersion == VersionEnum.Crm4 ? null : _connection2011.GetCreateActionForMultipleExecute(entity, detectDuplicate, primaryKeyToIgnore);
        }

        public ExecuteMultipleAction GetDeleteEntityAction(IDynamicsEntity entity)
        {
            return CRMVersion == VersionEnum.Crm4 ? null : _connection2011.GetDeleteActionForMultipleExecute(entity);
        }

        public ExecuteMultipleAction GetUpdateEntityAction(IDynamicsEntity entity, bool detectDuplicate)
        {
            return CRMVersion == VersionEnum.Crm4 ? null : _connection2011.GetUpdateActionForMultipleExecute(entity, detectDuplicate);
        }

        public ExecuteMultipleAction GetUpsertEntityAction(IDynamicsEntity entity, bool detectDuplicate)
        {
            return CRMVersion == VersionEnum.Crm4 ? null : _connection2011.GetUpsertActionForMultipleExecute(entity, detectDuplicate);
        }

        public void ExecuteActions(ref ExecuteMultipleCollection actions)
        {
            // For Crm4 the collection is left untouched and nothing is sent; the upsert variant
            // below behaves the same way.
            if (CRMVersion != VersionEnum.Crm4)
                _connection2011.ExecuteMultipleCreate(ref actions);
        }

        public void ExecuteUpsertActions(ref ExecuteMultipleCollection actions, bool detectDuplicateRecords)
        {
            if (CRMVersion != VersionEnum.Crm4)
                _connection2011.ExecuteMultipleUpsert(ref actions, detectDuplicateRecords);
        }

        /// <summary>
        /// Using the entity passed in to us, add the values to an entity and create/store it to the server.
        /// </summary>
        /// <param name="entity">Properties of the entity to store in Dynamics</param>
        /// <returns>ID of the entity that was created</returns>
        public string CreateEntityRecord(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            // Returns the new id as Guid text. For Crm4 this is the text of Guid.Empty when the
            // entity had no properties to send.
            var id = Guid.Empty;
            if (!IsConnected())
                throw new System.Exception("Cannot create record. Not connected to server.");

            if (CRMVersion == VersionEnum.Crm4)
            {
                id = CreateRecordOnCrm(entity, detectDuplicate, primaryKeyToIgnore);
            }
            else
            {
                id = _connection2011.CreateRecordOnCrm(entity, detectDuplicate, primaryKeyToIgnore);
            }

            return id.ToString();
        }

        /// <summary>
        /// This method will delete a record from Dynamics. An exception will be thrown if the record could not be deleted
        /// </summary>
        /// <param name="entity">The entity to delete from Dynamics</param>
        public void DeleteEntityRecord(IDynamicsEntity entity)
        {
            if (!IsConnected())
                throw new System.Exception("Cannot delete record. Not connected to server.");

            // For Crm4, three entities are removed through dedicated requests; all others use a
            // generic delete by primary key (see DeleteRecordOnCrm).
            if (CRMVersion == VersionEnum.Crm4)
            {
                DeleteRecordOnCrm(entity);
            }
            else
            {
                _connection2011.DeleteRecordOnCrm(entity);
            }
        }

        /// <summary>
        /// Try to create a record or update it. Depends on whether the primary key is specified. If it is then try to update, otherwise create
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="detectDuplicateRecords"></param>
        /// <returns></returns>
        public string UpsertEntityRecord(IDynamicsEntity entity, bool detectDuplicateRecords)
        {
            var id = Guid.Empty;
            if (!IsConnected())
                throw new System.Exception("Cannot upsert record. Not connected to server.");
            // The Crm4 branch decides between update and create from the primary-key value and may
            // fall back to updating a detected duplicate (see UpsertRecordOnCrm).
            if (CRMVersion == VersionEnum.Crm4)
            {
                id = UpsertRecordOnCrm(entity, detectDuplicateRecords);
            }
            else
            {
                id = _connection2011.UpsertRecordOnCrm(entity, detectDuplicateRecords);
            }

            return id.ToString();
        }

        /// <summary>
        /// update an record in Dynamics
        /// </summary>
        /// <param name="entity">The entity to update in Dynamics</param>
        /// <returns>The id of the updated row in Dynamics; empty string in case of failure</returns>
        public string UpdateEntityRecord(IDynamicsEntity entity, bool detectDuplicate)
        {
            var id = Guid.Empty;
            if (!IsConnected())
                throw new System.Exception("Cannot create record. Not connected to server.");

            // For Crm4 the entity must carry its primary-key value, or UpdateRecordOnCrm throws.
            if (CRMVersion == VersionEnum.Crm4)
            {
                id = UpdateRecordOnCrm(entity, detectDuplicate);
            }
            else
            {
                id = _connection2011.UpdateRecordOnCrm(entity, detectDuplicate);
            }

            return id.ToString();
        }

        /// <summary>
        /// Get Dynamics version specific service object.
        /// </summary>
        /// <param name="service"></param>
        /// <returns></returns>
        public object GetServiceObject(ServiceTypeEnum service)
        {
            // For Crm4 the returned objects are the wrapper types. Callers that cast to
            // CrmServiceWrapper get the fault-detail exception messages from its hiding Execute.
            if (!IsConnected())
                throw new System.Exception("Cannot get service. Not connected to server.");

            if (CRMVersion == VersionEnum.Crm4)
            {
                switch (service)
                {
                    case (ServiceTypeEnum.CrmService):
                        return _service;
                    case (ServiceTypeEnum.MetadataService):
                        return _metadataService;
                    case (ServiceTypeEnum.DiscoveryService):
                        return _discoService;
                    default:
                        throw new System.Exception("Unhandled service type.");
                }
            }

            return _connection2011.GetService(service);
        }

        /// <summary>
        /// Rebuilt from the cached metadata on every call. It casts each entry to CRM 4.0
        /// EntityMetadata, and when two entities share a type code the later one wins.
        /// </summary>
        internal Dictionary<int, string> CreateEntityTypeDictionary()
        {
            var entities = new Dictionary<int, string>();
            var cacheList = GetOrCreateEntityDictionary();
            foreach (EntityCache cache in cacheList.Values)
            {
                var entityMetadata = (EntityMetadata)cache.Metadata;
                entities[entityMetadata.ObjectTypeCode.Value] = cache.Name;
            }
            return entities;
        }

        /// <summary>
        /// Get the entity's code from the name. Many Dynamics api calls require type codes, so we have to
        ///  be able to convert the code from our internal entity name to their internally expected code.
        /// </summary>
        /// <param name="entity">Name of the entity to convert to a code</param>
        /// <returns>Dynamic specific code of the entity</returns>
        internal int GetTypeCodeFromEntity(string entity)
        {
            // Builds a fresh code map on each call instead of reusing _entityTypeCode.
            return (CreateEntityTypeDictionary().GetKeyForValue(entity));
        }


        /// <summary>
        /// Get the entity's name from the code. Many Dyanmics api calls return code values. This method looks up the entity string name from the code.
        /// Most of these calls include lookups, owner and customer data. We take that data and try to provide the entity name whenever possible.
        /// </summary>
        /// <param name="objectTypeCode">Code of the entity that we want to the the string name of</param>
        /// <returns>String name of the dynamics entity</returns>
        internal string GetEntityFromTypeCode(int objectTypeCode)
        {
            // Filled once and reused until Close. An unknown code makes the dictionary indexer
            // throw KeyNotFoundException.
            if (_entityTypeCode == null)
            {
                if (CRMVersion == VersionEnum.Crm4)
                    _entityTypeCode = CreateEntityTypeDictionary();
                else
                    _entityTypeCode = _connection2011.GetEntityTypeCode();
            }
            return Convert.ToString(_entityTypeCode[objectTypeCode]);
        }

        /// <summary>
        /// Unfortunately, Dynamics doesn't use our representations of Entities, Attributes and Codes. Which means
        /// that if a user specifies an entity, attribute and code, then we have to look up that code from Dynamics using
        /// a RetrieveAttributeRequest message.
        /// </summary>
        /// <param name="entity">Entity name</param>
        /// <param name="attribute">Attribute name</param>
        /// <param name="code">Alpha-numeric representation of the code value</param>
        /// <returns>Name/value pair of the entity, attribute and code; if no match then an exception is thrown.</returns>
        internal object GetAttributeCode(string entity, string attribute, object code)
        {
            // A null code passes through unchanged, so an empty column stays empty instead of
            // failing the lookup.
            if (code == null)
                return code;

            int intCode;
            // Numeric text such as "3" is taken as the code 3 directly, with no server call.
            if (int.TryParse(code.ToString(), out intCode))
            {
                code = intCode;
                return code;
            }

            // A label such as "Active" is looked up in the attribute's cached label-to-value map.
            // The lookup is case-sensitive, because the dictionary uses the default string
            // comparer.
            Dictionary<string, int> codes = GetEntityAndAttributeList(entity, attribute);
            if (codes.ContainsKey(code.ToString()))
                return codes[code.ToString()];
            throw new System.Exception(String.Format("Could not find value '{0}' in the picklist for column '{1}'. Verify this value is part of the picklist for the '{1}' column in the dynamics entity '{2}'.", code.ToString(), attribute, entity));
        }

        private Dictionary<string, int> GetEntityAndAttributeList(string entity, string attribute)
        {
            Dictionary<string, int> codes = null;
            // The entity must exist in the cached dictionary, or the indexer throws
            // KeyNotFoundException.
            EntityCache cache = GetOrCreateEntityDictionary()[entity];
            if (cache.CodeDictionary.ContainsKey(attribute))
                codes = cache.CodeDictionary[attribute];
            else
            {
                codes = new Dictionary<string, int>();
                codes = new Dictionary<string, int>();

                // For Crm4 the attribute's options are read as state options, each mapping its
                // invariant name to its numeric value.
                if (CRMVersion == VersionEnum.Crm4)
                {
                    var request = new RetrieveAttributeRequest
                        {
                            EntityLogicalName = entity,
                            LogicalName = attribute
                        };
                    var response = (RetrieveAttributeResponse)_metadataService.Execute(request);
                    var stateAttributeMetadata = (StateAttributeMetadata)response.AttributeMetadata;

                    foreach (StateOption option in stateAttributeMetadata.Options)
                    {
                        codes[option.InvariantName] = option.Value.Value;
                    }
                }
                else
                {
                    codes = _connection2011.GetEntityAttributeCode( entity, attribute );
                }

                // The map is stored per attribute on the entity's cache for both versions, so each
                // attribute is fetched from the server at most once until the cache is dropped.
                cache.CodeDictionary[attribute] = codes;
            }



            return codes;
        }

        /// <summary>
        /// Get a list of entities where the privilege type supplied is set to 'true'
        /// </summary>
        /// <param name="privilege"></param>
        /// <returns></returns>
        public string[] GetEntityList(int privilege)
        {
            // Returns entity logical names. For Crm4 it filters the cached metadata by the
            // requested privilege; other versions replace the whole list with the later-version
            // connection's result.
            var entityList = new ArrayList();

            if (!IsConnected())
                throw new System.Exception("Cannot get Entity List. Connection not available");

            Dictionary<string, EntityCache> cacheList = GetOrCreateEntityDictionary();

            if (CRMVersion == VersionEnum.Crm4)
            {
                // The integer is cast to PrivilegeType without validation.
                var privType = (PrivilegeType)privilege;
                foreach (EntityCache cache in cacheList.Values)
                {
                    var entityMetadata = (EntityMetadata)cache.Metadata;

                    // An entity is listed when any one condition holds: PrivilegeType.None asks
                    // for everything, the entity is importable, it has the requested privilege, or
                    // it is named in ShouldIncludeList.
                    if (privType == PrivilegeType.None || entityMetadata.IsImportable.Value ||
                        DoesPrivilegeExist(entityMetadata.Privileges, privType) ||
                        ShouldIncludeEntity(cache.Name))
                    {
                        entityList.Add(cache.Name);
                    }
                }
            }
            else
            {
                entityList = _connection2011.GetEntityList(privilege);
            }

            return ((string[])entityList.ToArray(typeof(string)));
        }

        /// <summary>
        /// Case-insensitive membership test against ShouldIncludeList.
        /// </summary>
        internal bool ShouldIncludeEntity(string entity)
        {
            //hack for CRM 5.0 since CRM 5.0 doesn't allow retrieval of entities that shouldn't be there.

            return (Array.Exists(ShouldIncludeList, item => item.Equals(entity, StringComparison.OrdinalIgnoreCase)));
        }

        private bool DoesPrivilegeExist(SecurityPrivilegeMetadata[] privs, PrivilegeType privType)
        {
            // True when at least one of the entity's privileges has exactly the requested type.
            return Array.Exists(privs, item => item.PrivilegeType.Value == privType);
        }

        /// <summary>
        /// Get data stored in the entity cache, if none was available, then we create one.
        /// </summary>
        /// <returns></returns>
        internal Dictionary<string, EntityCache> GetOrCreateEntityDictionary()
        {
            // Fetched at most once per connection, since every entity, attribute, state-code and
            // data lookup starts here; Close resets it when connections are not reused.
            if (_entityHashTable == null)
            {
                Dictionary<string, EntityCache> metadataList = null;
                if (CRMVersion == VersionEnum.Crm4)
                {
                    metadataList = new Dictionary<string, EntityCache>();
                    // Privileges are requested because GetEntityList filters on them; attributes
                    // are not requested, and GetEntityAttributes fetches them per entity instead.
                    var entityRequest = new RetrieveAllEntitiesRequest
                    {
                        MetadataItems = MetadataItems.IncludePrivileges | MetadataItems.IncludeRelationships
                    };
                    var entityResponse = (RetrieveAllEntitiesResponse)_metadataService.Execute(entityRequest);
                    foreach (EntityMetadata entity in entityResponse.CrmMetadata)
                    {
                        var cache = new EntityCache
                        {
                            Metadata = entity,
                            Name = entity.LogicalName,
                            PrimaryKey = entity.PrimaryKey
                        };

                        // Keyed by logical name; a repeated name overwrites the earlier entry.
                        metadataList[cache.Name] = cache;
                    }
                }
                else
                {
                    metadataList = _connection2011.CreateEntityCacheDictionary();
                }
                _entityHashTable = metadataList;
            }

            return _entityHashTable;
        }

        /// <summary>
        /// Fills in lookup targets before a CRM 4.0 create or update. Customer, lookup and owner
        /// values get their target entity name from a sibling type column, and numeric entity-name
        /// references become names.
        /// </summary>
        private void SetReferencePropertyValues(DynamicEntity entity)
        {
            foreach (Property property in entity.Properties)
            {
                var cust = property as CustomerProperty;
                var lookup = property as LookupProperty;
                var owner = property as OwnerProperty;
                var nameRef = property as EntityNameReferenceProperty;
                if (cust != null)
                {
                    // For lookups we'll use the name value and see if we have a column named NameType or NameObjectTypeCode.
                    //  If we do then we'll look up the entity name for the corresponding code and make that our entity name for the lookup field.
                    cust.Value.type = GetLookupPropertyType(entity, cust.Name, cust.Value.type);
                }
                else if (lookup != null)
                {
                    // For lookups we'll use the name value and see if we have a column named NameType or NameObjectTypeCode.
                    //  If we do then we'll look up the entity name for the corresponding code and make that our entity name for the lookup field.
                    lookup.Value.type = GetLookupPropertyType(entity, lookup.Name, lookup.Value.type);
                }
                else if (owner != null)
                {
                    // For lookups we'll use the name value and see if we have a column named NameType or NameObjectTypeCode.
                    //  If we do then we'll look up the entity name for the corresponding code and make that our entity name for the lookup field.
                    owner.Value.type = GetLookupPropertyType(entity, owner.Name, owner.Value.type);
                }
                else if (nameRef != null)
                {
                    // Only numeric text is converted: a reference holding "42" becomes the entity
                    // name mapped to code 42, while a value that is already a name is left alone.
                    var code = -1;
                    if (int.TryParse(nameRef.Value.Value, out code))
                    {
                        nameRef.Value.Value = GetEntityFromTypeCode(code);
                    }
                }
            }
        }

        /// <summary>
        /// Map a derived attribute name to the name Dynamics uses to store it
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static string FixAttributeName(string name)
        {
            // Maps derived column names to stored names: "contactyomi" becomes "contactyominame",
            // "regardingobjectidtype" becomes "regardingobjecttypecode", and "parentidtype"
            // becomes "parentidtypecode". Any other name is returned unchanged.
            var checkName = name;
            if (checkName.EndsWith("yomi"))
                return checkName + "name";

            if (checkName.Equals("regardingobjectidtype"))
                return "regardingobjecttypecode";

            if (checkName.Equals("objectidtype"))
                return "objecttypecode";

            if (checkName.Equals("parentidtype"))
                checkName = "parentidtypecode";

            return checkName;
        }

        /// <summary>
        /// Finds the column that names a lookup's target entity. For "regardingobjectid" it first
        /// tries "regardingobjectidtype", which FixAttributeName maps to "regardingobjecttypecode",
        /// then "regardingobjectidobjecttypecode". If neither exists, the lookup keeps defaultType.
        /// </summary>
        private string GetLookupPropertyType(DynamicEntity entity, string property, string defaultType)
        {
            var propName = FixAttributeName(property + "type");
            object foundProp = FindPropertyByName(entity.Properties, propName);
            if (foundProp == null)
            {
                propName = FixAttributeName(property + "objecttypecode");
                foundProp = FindPropertyByName(entity.Properties, propName);
            }

            if (foundProp == null)
                return defaultType;

            var code = -1;

            // The type column may arrive as a number, a picklist or an entity-name reference.
            // Numbers and picklists are converted from a type code; non-numeric reference text is
            // already an entity name and is returned directly.
            var numericCode = foundProp as CrmNumberProperty;
            var picklistCode = foundProp as PicklistProperty;
            var stringCode = foundProp as EntityNameReferenceProperty;

            if (numericCode != null)
                code = numericCode.Value.Value;
            else if (picklistCode != null)
                code = picklistCode.Value.Value;
            else if (stringCode != null)
            {
                if (!int.TryParse(stringCode.Value.Value, out code))
                {
                    return stringCode.Value.Value;
                }
            }
            else
                throw new System.Exception("Unhandled lookup type: " + foundProp);

            // Codes go through GetEntityFromTypeCode, which throws for a code the server does not
            // know.
            return GetEntityFromTypeCode(code);
        }

        Property FindPropertyByName(Property[] props, string propName)
        {
            // Case-insensitive name match; returns the first matching property, or null when there
            // is none.
            return Array.Find(props, item => item.Name.Equals(propName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// When we try to perform updates on entities, we sometimes have to treat generic updates
        ///  to entities as a special case. For those entities, we return a Request object to perform
        ///  the update. The calling method doesn't know whether it should perform an update or create
        ///  so it depends on this method to figure out what to do. In this method, null is returned
        ///  when we don't want to perform a custom update, otherwise we return the request object
        ///  if we do.
        /// </summary>
        /// <param name="entityToCheck"></param>
        /// <param name="entity"></param>
        /// <param name="id"></param>
        private Request CheckAndRunCustomUpdate(string entityToCheck, IDynamicsEntity entity, Guid id)
        {
            // Returns a dedicated request for one of the five special attribute names, or null for
            // any other name. Each builder also returns null when the entity lacks the value it
            // needs.
            switch (entityToCheck)
            {
                case "statecode":
                    return GetUpdateStatusCodeRequest(entity, id);
                case "ownerid":
                    return GetUpdateOwnerRequest(entity, id);
                case "parentsystemuserid":
                    return GetUpdateParentSystemuserRequest(entity, id);
                case "businessunitid":
                    return GetUpdateBusinessUsitRequest(entity, id);
                case "parentbusinessunitid":
                    return GetUpdateParentBusinessunitRequest(entity, id);
                default:
                    return null;
            }
        }

        private Request GetUpdateParentBusinessunitRequest(IDynamicsEntity entity, Guid id)
        {
            // A missing value means no request. Any value that is not GUID text makes the Guid
            // constructor throw FormatException.
            object parentBuidObj = entity.GetEntityPropertyValue("parentbusinessunitid");
            if (parentBuidObj == null)
            {
                return null;
            }

            var request = new SetParentBusinessUnitRequest
            {
                BusinessUnitId = id,
                ParentId = new Guid(parentBuidObj.ToString())
            };
            return request;
        }

        private Request GetUpdateBusinessUsitRequest(IDynamicsEntity entity, Guid id)
        {
            object businessUserObj = entity.GetEntityPropertyValue("businessunitid");
            if (businessUserObj == null)
            {
                return null;
            }

            // Moves a user to another business unit. The reassign principal is the same user, so
            // the user's records stay with that user.
            var request = new SetBusinessSystemUserRequest();
            request.UserId = id;
            request.BusinessId = new Guid(businessUserObj.ToString());
            request.ReassignPrincipal = new SecurityPrincipal();
            request.ReassignPrincipal.PrincipalId = id;
            request.ReassignPrincipal.Type = SecurityPrincipalType.User;

            return request;
        }

        private Request GetUpdateOwnerRequest(IDynamicsEntity entity, Guid id)
        {
            // A missing ownerid means no reassignment. A missing owneridtype counts as 8, which
            // the existing comment says is systemuser.
            object ownerObj = entity.GetEntityPropertyValue("ownerid");
            if (ownerObj == null)
            {
                return null;
            }
            object typeObj = entity.GetEntityPropertyValue("owneridtype");
            if (typeObj == null)
                typeObj = 8; //default to systemuser


            // Only a type of exactly 8 gives a user principal; any other value, for example 9,
            // gives a team principal.
            var securityPrincipal = new SecurityPrincipal
                                        {
                                            Type = Convert.ToInt32(typeObj) ==
                                                   8
                                                       ? SecurityPrincipalType.User
                                                       : SecurityPrincipalType.Team,
                                            PrincipalId = new Guid(ownerObj.ToString())
                                        };
            var target = new TargetOwnedDynamic
                             {
                                 EntityName = entity.Name,
                                 EntityId = id
                             };

            var request = new AssignRequest
                              {
                                  Assignee = securityPrincipal,
                                  Target = target
                              };

            return request;
        }

        private Request GetParentBusinessunitUpdateRequest(IDynamicsEntity entity, Guid id)
        {
            object parentBuidObj = entity.GetEntityPropertyValue("parentbusinessunitid");
            if (parentBuidObj == null)
            {
                return null;
            }

            var request = new SetParentBusinessUnitRequest
                              {
                                  BusinessUnitId = id,
                                  ParentId = new Guid(parentBuidObj.ToString())
                              };
            return request;
        }

        private Request GetUpdateParentSystemuserRequest(IDynamicsEntity entity, Guid id)
        {
            // Sets the user's parent user; it returns null when the entity has no
            // parentsystemuserid.
            object parentUserObj = entity.GetEntityPropertyValue("parentsystemuserid");
            if (parentUserObj == null)
            {
                return null;
            }

            var request = new SetParentSystemUserRequest()
                              {
                                  UserId = id,
                                  ParentId = new Guid(parentUserObj.ToString())
                              };
            return request;
        }

        private Request GetUpdateStatusCodeRequest(IDynamicsEntity entity, Guid id)
        {
            // The statecode value may be a number or a name: numeric text becomes the state's
            // invariant name through the cached state options, and a name passes through. An empty
            // result means no state change.
            var newState = GetStateCodeFromEntity(entity.Name, Convert.ToString(entity.GetEntityPropertyValue("statecode")));
            if (string.IsNullOrEmpty(newState))
            {
                return (null);
            }

            object status = entity.GetEntityPropertyValue("statuscode");
            // A missing statuscode is sent as -1.
            if (status == null)
                status = -1;

            if (entity.Name.Equals("opportunity", StringComparison.OrdinalIgnoreCase))
            {
                // Opportunities and sales orders need their own state requests. Enum.Parse is
                // case-sensitive and throws ArgumentException when the name is not a member of the
                // enum.
                var request = GetUpdateOpportunityRequest(id, (OpportunityState)Enum.Parse(typeof(OpportunityState), newState), Convert.ToInt32(status));
                return (request);
            }

            if (entity.Name.Equals("salesorder", StringComparison.OrdinalIgnoreCase))
            {
                var request = GetUpdateSalesOrderRequest(id, (SalesOrderState)Enum.Parse(typeof(SalesOrderState), newState), Convert.ToInt32(status));
                return (request);
            }

            // Allow less work for CRM server.
            var setStateRequest = new SetStateDynamicEntityRequest
            {
                Entity = new Moniker
                {
                    Name = entity.Name,
                    Id = id
                },
                State = newState,
                Status = Convert.ToInt32(status)
            };

            // Every other entity gets a generic set-state request using the state name and the
            // status number.
            return setStateRequest;
        }

        private Request GetUpdateSalesOrderRequest(Guid id, SalesOrderState state, int status)
        {
            // The close record is prepared up front; only the cancel and fulfil branches use it.
            var lookup = new orderclose
            {
                salesorderid = new Lookup()
            };
            lookup.salesorderid.type = EntityName.salesorder.ToString();
            lookup.salesorderid.Value = id;

            switch (state)
            {
                // Active and Submitted use a plain state change, Canceled and Fulfilled close the
                // order with the given status, and Invoiced converts the order to an invoice.
                case SalesOrderState.Active:
                case SalesOrderState.Submitted:
                    var request = new SetStateSalesOrderRequest
                    {
                        EntityId = id,
                        SalesOrderState = state,
                        SalesOrderStatus = status
                    };
                    return (request);
                case SalesOrderState.Canceled:
                    var cancelRequest = new CancelSalesOrderRequest
                    {
                        OrderClose = lookup,
                        Status = status
                    };
                    return (cancelRequest);
                case SalesOrderState.Fulfilled:
                    var fulfillRequest = new FulfillSalesOrderRequest
                    {
                        OrderClose = lookup,
                        Status = status
                    };
                    return (fulfillRequest);
                case SalesOrderState.Invoiced:
                    var invoiceRequest = new ConvertSalesOrderToInvoiceRequest
                    {
                        SalesOrderId = id,
                        ColumnSet = new ColumnSet
                        {
                            Attributes = new[] { "invoiceid", "totalamount" }
                        }
                    };
                    return (invoiceRequest);
                // Any other state returns null, so the caller sends no follow-up request and the
                // order's state stays unchanged.
                default:
                    return (null);
            }
        }

        private Request GetUpdateOpportunityRequest(Guid id, OpportunityState state, int status)
        {
            var oppClose = new opportunityclose
                               {
                                   opportunityid = new Lookup()
                               };
            oppClose.opportunityid.type = EntityName.opportunity.ToString();
            oppClose.opportunityid.Value = id;

            // Open uses a plain state change, while Won and Lost close the opportunity through an
            // opportunity-close record carrying the status.
            switch (state)
            {
                case OpportunityState.Open:
                    var request = new SetStateOpportunityRequest
                    {
                        EntityId = id,
                        OpportunityState = OpportunityState.Open,
                        OpportunityStatus = status
                    };
                    return (request);
                case OpportunityState.Won:
                    var winRequest = new WinOpportunityRequest
                    {
                        OpportunityClose = oppClose,
                        Status = status
                    };
                    return (winRequest);
                case OpportunityState.Lost:
                    var loseRequest = new LoseOpportunityRequest
                    {
                        OpportunityClose = oppClose,
                        Status = status
                    };
                    return (loseRequest);
                // Unlike sales orders, an unhandled opportunity state throws instead of being
                // skipped.
                default:
                    throw new System.Exception("Unhandled opportunity state.");
            }
        }

        /// <summary>
        /// Chooses the operation by the primary-key value: if present, the record is updated; if
        /// absent, it is created. A create that fails with a duplicate-detection fault, while
        /// detection is on, turns into an update of the first matching record.
        /// </summary>
        private Guid UpsertRecordOnCrm(IDynamicsEntity entity, bool detectDuplicateRecords)
        {
            var id = Guid.Empty;
            bool create = true;
            if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
            {
                create = false;
            }
            if (create)
            {
                try
                {
                    // Goes through the public CreateEntityRecord, which for Crm4 comes back to
                    // CreateRecordOnCrm and leaves out the primary-key column.
                    id = new Guid(CreateEntityRecord(entity, detectDuplicateRecords, entity.PrimaryKey));
                }
                catch (System.Exception exp)
                {
                    if (!detectDuplicateRecords)
                    {
                        throw;
                    }
                    // The wrapper turns SOAP faults into messages made of the fault detail XML, so
                    // this checks that text for the duplicate marker. Any other failure is
                    // rethrown unchanged.
                    if (!exp.Message.Contains("HasDuplicates"))
                        throw;

                    BusinessEntity match = FindMatchingRecord(entity);
                    EntityCache cache = GetOrCreateEntityDictionary()[entity.Name];
                    // Reads the matched record's key by reflection, using the property named by
                    // the cached primary-key attribute, and casts the result to Key.
                    var pk = (Key)match.GetType().InvokeMember(cache.PrimaryKey, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.GetProperty, null, match, new object[] { });
                    // The key is added to a clone, so the caller's entity is left without a
                    // primary key.
                    IDynamicsEntity newEntity = entity.Clone();
                    int index = newEntity.AddEntityProperty(cache.PrimaryKey, 13, String.Empty);
                    newEntity.SetEntityPropertyValue(index, pk.Value);
                    return new Guid(UpdateEntityRecord(newEntity, detectDuplicateRecords));
                }
            }
            else
            {
                id = new Guid(UpdateEntityRecord(entity, detectDuplicateRecords));
            }

            return id;
        }

        private Guid UpdateRecordOnCrm(IDynamicsEntity entity, bool detectDuplicate)
        {
            // The entity must carry its key under the cached primary-key name, and that value must
            // be GUID text.
            EntityCache cache = GetOrCreateEntityDictionary()[entity.Name];
            var primaryKeyValue = entity.GetEntityPropertyValue(cache.PrimaryKey);
            if (primaryKeyValue == null)
                throw new System.Exception(string.Format("Cannot update record. Could not find PrimaryKey property for entity with primary key value of '{0}'.", cache.PrimaryKey));
            var id = new Guid(primaryKeyValue.ToString());

            var newEntity = (DynamicEntity)entity.CreateEntityWithProperties(string.Empty);
            SetReferencePropertyValues(newEntity);

            // A single property, such as the key alone, gives nothing to update, so the plain
            // update is skipped; the follow-up requests below still run.
            if (newEntity.Properties.Length > 1)
            {
                var update = new TargetUpdateDynamic
                {
                    Entity = newEntity
                };

                var updateRequest = new UpdateRequest
                {
                    Target = update
                };

                // With duplicate detection on, the server is asked not to create or save
                // duplicates and to run the check synchronously, so a duplicate surfaces as a
                // fault from this call.
                if (detectDuplicate)
                {
                    var dupeDet = new CreateDuplicatesOptionalParameter
                    {
                        Value = false
                    };
                    var persist = new PersistInSyncOptionalParameter
                    {
                        Value = true
                    };
                    updateRequest.OptionalParameters = new OptionalParameter[] { dupeDet, persist };
                }

                _service.Execute(updateRequest);
            }

            // Runs after the plain update, in the order of customUpdateEntities. A failure
            // part-way leaves the earlier changes already applied.
            foreach (string checkPrimaryKey in customUpdateEntities)
            {
                Request customRequest = CheckAndRunCustomUpdate(checkPrimaryKey, entity, id);
                if (customRequest != null)
                {
                    _service.Execute(customRequest);
                }
            }

            return id;
        }

        public static bool IsAttributeUpdateable(string entity, string attribute)
        {
            // The three custom-create entities report no updateable attributes. The entity name
            // match is case-sensitive.
            if (_customCreateEntities.Contains(entity)) return false;

            return customUpdateEntities.Contains(attribute.ToLower());
        }

        public static bool IsAttributeCreateable(string entity, string attribute)
        {
            // Only stringmap has a list of creatable columns; statecode counts as creatable for
            // every entity, because CreateRecordOnCrm applies it through a follow-up request.
            var cList = new Hashtable();
            cList["stringmap"] = new[] { "attributename", "attributevalue", "langid", "objecttypecode", "value" };

            entity = entity.ToLower();

            if (attribute.Equals("statecode", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            // The entity name is lower-cased first; any entity other than stringmap reports false
            // here.
            if (!cList.Contains(entity)) return false;


            var list = (string[])cList[entity];
            return (Array.Exists(list, item => item.Equals(attribute, StringComparison.OrdinalIgnoreCase)));
        }

        private bool CheckAndRunCustomDelete(IDynamicsEntity entity)
        {
            // Three entities are removed through dedicated requests. It returns true when one of
            // them handled the delete, so DeleteRecordOnCrm skips its generic delete.
            if (new[] { "campaignactivityitem", "campaignitem", "listmember" }.Contains(entity.Name))
            {
                switch (entity.Name)
                {
                    case "campaignactivityitem":
                        DeleteCampaignActivityItem(entity);
                        return true;
                    case "campaignitem":
                        DeleteCampaignItem(entity);
                        return true;
                    case "listmember":
                        DeleteMemberList(entity);
                        return true;
                    default:
                        return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Removes an item from a campaign activity; both the activity id and the item id are
        /// required GUIDs.
        /// </summary>
        private void DeleteCampaignActivityItem(IDynamicsEntity entity)
        {
            var request = new RemoveItemCampaignActivityRequest();

            object objInput = null;
            objInput = entity.GetEntityPropertyValue("campaignactivityid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "campaignactivityid"));
            request.CampaignActivityId = new Guid(objInput.ToString());

            objInput = entity.GetEntityPropertyValue("campaignactivityitemid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "campaignactivityitemid"));
            request.ItemId = new Guid(objInput.ToString());

            var service = ((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService));
            service.Execute(request);
        }

        /// <summary>
        /// Removes an item from a campaign; the campaign id and the item's entity id are both
        /// required.
        /// </summary>
        private void DeleteCampaignItem(IDynamicsEntity entity)
        {
            var request = new RemoveItemCampaignRequest();

            object objInput = null;

            objInput = entity.GetEntityPropertyValue("campaignid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "campaignid"));
            request.CampaignId = new Guid(objInput.ToString());

            objInput = entity.GetEntityPropertyValue("campaignitemid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "campaignitemid"));
            request.EntityId = new Guid(objInput.ToString());

            var service = ((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService));
            service.Execute(request);
        }

        /// <summary>
        /// Removes a member from a list, using listid and listmemberid as the required values.
        /// </summary>
        private void DeleteMemberList(IDynamicsEntity entity)
        {
            var request = new RemoveMemberListRequest();

            object objInput = null;

            objInput = entity.GetEntityPropertyValue("listid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "listid"));
            request.ListId = new Guid(objInput.ToString());

            objInput = entity.GetEntityPropertyValue("listmemberid");
            if (objInput == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "listmemberid"));
            request.EntityId = new Guid(objInput.ToString());

            var service = ((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService));
            service.Execute(request);
        }

        /// <summary>
        /// Generic delete by primary key for every entity not handled by CheckAndRunCustomDelete;
        /// the key value must be present and be GUID text.
        /// </summary>
        private void DeleteRecordOnCrm(IDynamicsEntity entity)
        {
            if (!CheckAndRunCustomDelete(entity))
            {
                EntityCache cache = GetOrCreateEntityDictionary()[entity.Name];

                var id = entity.GetEntityPropertyValue(cache.PrimaryKey);
                if (id == null)
                    throw new System.Exception(string.Format("Cannot delete record. Could not find PrimaryKey property for entity with primary key value of '{0}'.", cache.PrimaryKey));

                var target = new TargetDeleteDynamic
                                 {
                                     EntityName = entity.Name,
                                     EntityId = new Guid(id.ToString())
                                 };

                var request = new DeleteRequest
                                  {
                                      Target = target
                                  };

                _service.Execute(request);
            }
        }

        /// <summary>
        /// Adds an item to a campaign instead of creating a record. Campaign id, item id and item
        /// type are required, and the response's campaign-item id is returned.
        /// </summary>
        private Guid CreateCampaignItem(IDynamicsEntity entity)
        {
            var request = new AddItemCampaignRequest();

            object value = null;

            // Campaign id, required
            value = entity.GetEntityPropertyValue("campaignid");
            if (value == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "campaignid"));
            request.CampaignId = new Guid(value.ToString());

            // Entity id, required
            value = entity.GetEntityPropertyValue("entityid");
            if (value == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "entityid"));
            request.EntityId = new Guid(value.ToString());

            // Entity type, required
            value = entity.GetEntityPropertyValue("entitytype");
            if (value == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "entitytype"));

            // The type may be a code or a name: a code such as 42 becomes the entity name mapped
            // to 42, and a name passes through.
            var typeString = value.ToString();
            var type = -1;
            if (int.TryParse(typeString, out type))
            {
                typeString = GetEntityFromTypeCode(type);
            }
            // The name must match an EntityName member exactly, or Enum.Parse throws
            // ArgumentException.
            request.EntityName = (EntityName)Enum.Parse(typeof(EntityName), typeString);

            var response = (AddItemCampaignResponse)((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
            return response.CampaignItemId;
        }

        /// <summary>
        /// Adds an entity to a marketing list; the list id and the entity id are required, and the
        /// response's id is returned.
        /// </summary>
        private Guid CreateMemberList(IDynamicsEntity entity)
        {
            var request = new AddMemberListRequest();

            object value = null;

            // List id, required
            value = entity.GetEntityPropertyValue("listid");
            if (value == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "listid"));
            request.ListId = new Guid(value.ToString());

            // Entity id, required
            value = entity.GetEntityPropertyValue("entityid");
            if (value == null)
                throw new System.Exception(String.Format(ERROR_MESSAGE_PROPERTY_NOT_FOUND, "entityid"));
            request.EntityId = new Guid(value.ToString());

            var response = (AddMemberListResponse)((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
            return response.Id;
        }

        /// <summary>
        /// Adds an item to a campaign activity. itemobjecttypecode goes through the same
        /// code-or-name conversion as in CreateCampaignItem.
        /// </summary>
        private Guid CreateCampaignActivityItem(IDynamicsEntity entity)
        {
            var request = new AddItemCampaignActivityRequest();

            object value = null;

            // Campaign Activity id, required
            value = entity.GetEntityPropertyValue("campaignactivityid");
            if (value == null)
                throw new System.Exception(String.Format("Could not find property campaignactivityid"));
            request.CampaignActivityId = new Guid(value.ToString());

            // Item id, required
            value = entity.GetEntityPropertyValue("itemid");
            if (value == null)
                throw new System.Exception(String.Format("Could not find property itemid"));
            request.ItemId = new Guid(value.ToString());

            // Entity type, required
            value = entity.GetEntityPropertyValue("itemobjecttypecode");
            if (value == null)
                throw new System.Exception(String.Format("Could not find property itemobjecttypecode"));

            var typeString = value.ToString();
            var type = -1;
            if (int.TryParse(typeString, out type))
            {
                typeString = GetEntityFromTypeCode(type);
            }
            request.EntityName = (EntityName)Enum.Parse(typeof(EntityName), typeString);

            var response = (AddItemCampaignActivityResponse)((CrmServiceWrapper)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
            return response.CampaignActivityItemId;
        }

        /// <summary>
        /// Returns the new id for the three custom-create entities, and null for all others, so the
        /// caller can tell "handled" apart from "not handled".
        /// </summary>
        private Guid? CheckAndRunCustomCreate(IDynamicsEntity entity)
        {

            if (_customCreateEntities.Contains(entity.Name))
            {
                switch (entity.Name)
                {
                    case "campaignactivityitem":
                        return CreateCampaignActivityItem(entity);

                    case "campaignitem":
                        return CreateCampaignItem(entity);

                    case "listmember":
                        return CreateMemberList(entity);
                }
            }

            return null;
        }



        /// <summary>
        /// The custom creates come first. Otherwise it builds a dynamic entity without
        /// primaryKeyToIgnore, fixes its lookup targets, creates it, and then applies any statecode
        /// through a follow-up request.
        /// </summary>
        private Guid CreateRecordOnCrm(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            var newId = Guid.Empty;
            var objectId = CheckAndRunCustomCreate( entity );
            if (objectId != null)
            {
                return objectId.Value;
            }

            var newEntity = (DynamicEntity)entity.CreateEntityWithProperties(primaryKeyToIgnore);
            SetReferencePropertyValues(newEntity);

            // With no properties left there is nothing to create, and the method returns
            // Guid.Empty.
            if (newEntity.Properties.Length > 0)
            {

                var targetEntity = new TargetCreateDynamic
                {
                    Entity = newEntity
                };

                var request = new CreateRequest
                {
                    Target = targetEntity
                };

                if (detectDuplicate)
                {
                    var dupeDet = new CreateDuplicatesOptionalParameter
                    {
                        Value = false
                    };
                    var persist = new PersistInSyncOptionalParameter
                    {
                        Value = true
                    };
                    request.OptionalParameters = new OptionalParameter[] { dupeDet, persist };
                }

                var response = (CreateResponse)_service.Execute(request);

                newId = response.id;

                //let specific entity handle; same logic works for update operation

                var uRequest = CheckAndRunCustomUpdate("statecode", entity, newId);
                // The state is set in a second request on the new id, using the same statecode
                // handling as an update.
                if (uRequest != null)
                {
                    _service.Execute(uRequest);
                }
            }

            return newId;
        }

        /// <summary>
        /// Asks the server for duplicates of the entity's values, one result per page, and returns
        /// the first match or null when there is none.
        /// </summary>
        private BusinessEntity FindMatchingRecord(IDynamicsEntity entity)
        {
            BusinessEntity record = null;

            var matchRequest = new RetrieveDuplicatesRequest
            {
                MatchingEntityName = entity.Name,
                BusinessEntity = (DynamicEntity)entity.CreateEntityWithProperties(string.Empty),
                PagingInfo = new PagingInfo()
            };
            matchRequest.PagingInfo.Count = 1;
            matchRequest.PagingInfo.PageNumber = 1;

            var matchResponse = (RetrieveDuplicatesResponse)_service.Execute(matchRequest);

            if (matchResponse.DuplicateCollection.BusinessEntities.Length > 0)
                record = matchResponse.DuplicateCollection.BusinessEntities[0];

            return record;
        }

        /// <summary>
        /// Answers from a set of every primary key of the entity, built once from GetDataForEntity.
        /// All rows are fetched on first use, and later new records are not seen until the cache is
        /// dropped.
        /// </summary>
        internal bool DoesEntityHaveId(string entity, Guid id)
        {
            EntityCache cache = GetOrCreateEntityDictionary()[entity];

            if (cache.Ids == null)
            {
                var ids = new Hashtable();

                Hashtable[] entities = GetDataForEntity(entity);
                Array.ForEach(entities, item =>
                {
                    // Each row's primary-key element holds GUID text; the parsed Guid becomes a
                    // set key.
                    var element = (XmlNode)item[cache.PrimaryKey];
                    var newGuid = new Guid(element.InnerText);
                    ids[newGuid] = null;
                }
                );

                cache.Ids = ids;
            }


            return cache.Ids.Contains(id);
        }

        /// <summary>
        /// Fetches every row of the entity once and caches the rows on the entity's cache.
        /// </summary>
        private Hashtable[] GetDataForEntity(string entityName)
        {
            EntityCache cache = GetOrCreateEntityDictionary()[entityName];

            if (cache.Data == null)
            {
                // Only the count and the entity name are filled here. The literal "{0}" and "{1}"
                // survive as placeholders, for example page='{0}' paging-cookie='{1}' with count
                // 2000, so GetDataFromCRMServer can fill in the page number and cookie.
                var query = string.Format("<fetch mapping='logical' count='{0}' page='{1}' paging-cookie='{2}'><entity name='{3}'><all-attributes/></entity></fetch>",
                                          2000, "{0}", "{1}", entityName);
                cache.Data = GetDataFromCRMServer(query);
            }

            return cache.Data;
        }

        /// <summary>
        /// Provided a Fetch Xml query, go out and get XML data from the server. In some cases, we will run this message
        /// multiple times depending on whether or not our initial request returns a value that is bigger than the count value specified.
        /// </summary>
        /// <param name="fetchXML">this definintion is extended from MS SDK <fetch> -- which SSIS Package Develpment must follow</param>
        /// <returns>Our "data" from Dynamics</returns>
        public string ExecuteFetch(string fetchXML)
        {
            // Parses the query's attributes before running it. For Crm4 the raw result then goes
            // through AttachPartyList; later versions receive the attributes with the query.
            if (!IsConnected())
                throw new System.Exception("Cannot fetch data. Not connected to server.");

            var fetchAttributes = GetFetchAttributes( fetchXML );

            if (CRMVersion == VersionEnum.Crm4)
            {

                var fetchResults = _service.Fetch(fetchXML);
                // Party-list columns cannot be fetched directly, so they are filled in afterwards
                // from activityparty rows.
                return AttachPartyList(fetchResults, fetchAttributes, PARTY_TYPE_ATTRIBUTE);
            }

            return _connection2011.ExecuteFetch( fetchXML, fetchAttributes );
        }

        /// <summary>
        /// Call the IOrganizationService for Change Tracking; can only be called for CRM 5.0 and later
        /// </summary>
        /// <param name="entityName"></param>
        /// <param name="columns"></param>
        /// <param name="pageNumber"></param>
        /// <param name="batchSize"></param>
        /// <param name="dataToken"></param>
        /// <returns></returns>
        public string ExecuteChangeTrackingRequest(string entityName, string[] columns, int pageNumber = 1, int batchSize = 5000, string dataToken = null)
        {
            // Change tracking is always delegated to the later-version connection, whatever
            // CRMVersion is set.
            if (!IsConnected())
                throw new System.Exception("Cannot fetch data. Not connected to server.");

            return (_connection2011.ExecuteChangeTrackingRequest(entityName, columns, pageNumber, batchSize, dataToken));
        }

        /// <summary>
        /// Fills each result's party-list columns with a semicolon-joined list built from the
        /// cached activityparty rows that share the result's activityid and whose participation
        /// type fits the column. Results without an activityid child are left as they are.
        /// </summary>
        internal string AttachPartyList(string resultXml, IEnumerable<IDynamicsAttribute> fetchAttributes, int partyListType)
        {
            if (resultXml == null)
                throw new ArgumentNullException("resultXml");
            if (fetchAttributes == null)
                throw new ArgumentNullException("fetchAttributes");

            // Assumption: resultXml schema is <resultset><result><attribtue/><attribute/>...</resultset>

            var partyListAttributes = fetchAttributes.Where(attribute => attribute.DynamicsAttributeType == partyListType).ToList();
            // Without party-list columns the result is returned untouched, and no activityparty
            // data is fetched.
            if (!partyListAttributes.Any())
                return resultXml;

            // The first call loads every activityparty row through a paged fetch; later calls
            // reuse the cached rows.
            var activityParties = GetDataForEntity("activityparty");
            if (activityParties == null)
                return resultXml;

            XmlDocument document = new XmlDocument();
            // A null resolver means loading the document fetches no external resources.
            document.XmlResolver = null;
            document.LoadXml(resultXml);

            XmlNodeList results = document.SelectNodes("/resultset/result");
            if (results == null)
                return resultXml;

            foreach (XmlNode resultNode in results)
            {
                XmlNode acitivityIdNode = resultNode.SelectSingleNode("activityid");
                if (acitivityIdNode == null)
                    continue;

                // Every cached party row is scanned for each result, comparing the activityid text
                // exactly.
                var matchingActivityParties =
                    activityParties.ToList().Where(activityParty =>
                    {
                        XmlNode node = activityParty["activityid"] as XmlNode;
                        if (node == null)
                            return false;

                        return node.InnerText == acitivityIdNode.InnerText;
                    }
                    ).ToList();

                partyListAttributes.ForEach(attribute =>
                {
                    // The column name picks the participation types: "to" gives [2], "cc" gives
                    // [3], and "allparties" gives every type in the dictionary.
                    var activityPartyTypes = GetActivityPartyTypes(attribute.Name);

                    // Filter activity parts by part type
                    var matchingCrmActivityParties = matchingActivityParties.Where(activityParty =>
                    {
                        // Rows without a numeric participationtypemask never match.
                        XmlNode node = activityParty["participationtypemask"] as XmlNode;
                        if (node == null)
                            return false;

                        int type;
                        return (int.TryParse(node.InnerText, out type)) && (activityPartyTypes.Contains(type));
                    }).ToList();


                    StringBuilder activityPartiesString = new StringBuilder();

                    matchingCrmActivityParties.ForEach(activityParty =>
                    {
                        // Happy path
                        string partyString = string.Empty;
                        // A party with an id becomes "entityname:id", for example "contact:"
                        // followed by the GUID. If the type attribute is not numeric, or maps to
                        // an empty name, the party is skipped.
                        XmlElement partyId = activityParty["partyid"] as XmlElement;
                        if (partyId != null)
                        {
                            int partyType;
                            if (int.TryParse(partyId.GetAttribute("type"), out partyType))
                            {
                                string entityName = GetEntityFromTypeCode(partyType);
                                if (!String.IsNullOrEmpty(entityName))
                                    partyString = entityName + ":" + partyId.InnerText;
                            }
                        }

                        // No party id, use addressused instead
                        else
                        {
                            // addressused is read only when partyid is absent, and only if it has
                            // text.
                            XmlElement addressUsed = activityParty["addressused"] as XmlElement;
                            if (addressUsed != null)
                                partyString = addressUsed.InnerText;
                        }

                        if (String.IsNullOrEmpty(partyString))
                            return;

                        // Parties are joined with ";" and no trailing separator, such as
                        // "contact:<guid>;account:<guid>".
                        if (activityPartiesString.Length > 0)
                            activityPartiesString.Append(";");
                        activityPartiesString.Append(partyString);
                    });

                    // A column with no matching parties is left as fetched.
                    if (activityPartiesString.Length == 0)
                        return;

                    // An existing column's text is replaced; otherwise a new element with the
                    // column's name is appended to the result.
                    XmlNode attributeNode = resultNode.SelectSingleNode(attribute.Name);
                    if (attributeNode == null)
                    {
                        XmlElement element = document.CreateElement(attribute.Name);
                        element.InnerText = activityPartiesString.ToString();
                        resultNode.AppendChild(element);
                    }
                    else
                        attributeNode.InnerText = activityPartiesString.ToString();
                });
            }

            return document.InnerXml;
        }

        /// <summary>
        /// The name is lower-cased and trimmed before the lookup, so " To " counts; "allparties" is
        /// also accepted.
        /// </summary>
        public bool IsActivityPartyType(string attributeName)
        {
            if (attributeName == null)
                throw new ArgumentNullException("attributeName");

            var attrName = attributeName.ToLower().Trim();
            return ( _activityPartyTypeDictionary.ContainsKey(attrName) || attrName == "allparties" );
        }

        /// <summary>
        /// Method to return the int participation type from the xml attribute name suffix. e.g. for attribute to_participationtypemask, docuemnt 
        /// type to suffix "to" to element participationtypemask and look up corresponding value in dictionary |_activityPartyTypes|.
        /// </summary>
        /// <param name="attrName"></param>
        /// <returns>
        /// A list of int the resembles the ActivityParty.ParticipationType for which the conversion is being asked
        /// </returns>
        static IEnumerable<int> GetActivityPartyTypes(string attrName)
        {
            // Matching is exact and case-sensitive here, unlike IsActivityPartyType. Unknown names
            // give an empty list, so no party matches that column.
            int value;
            if (_activityPartyTypeDictionary.TryGetValue(attrName, out value))
            {
                return new List<int>() { value };
            }

            // Every dictionary value is returned, duplicates included (1 appears for both "sender"
            // and "from"); that is harmless for the Contains test.
            if (attrName == "allparties")
                return _activityPartyTypeDictionary.Values.ToList();

            return new List<int>();
        }

        /// <summary>
        /// Retrieve the columns for the supplied entity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public IDynamicsAttribute[] GetEntityAttributes(string entity)
        {
            // For Crm4 each call asks the metadata service for the entity's attributes without
            // caching, and wraps each one in DynamicsAttribute.
            var attrCol = new ArrayList();

            if (!IsConnected())
                    throw new System.Exception("Cannot get entity attributes. Connection not available");

            if (CRMVersion == VersionEnum.Crm4)
            {
                var request = new RetrieveEntityRequest
                    {
                        EntityItems = GarbeNix.TaskFactory.Dynamics.MetadataService.EntityItems.IncludeAttributes,
                        LogicalName = entity
                    };
                var response = (RetrieveEntityResponse)_metadataService.Execute(request);

                foreach (AttributeMetadata attrMetadata in response.EntityMetadata.Attributes)
                {
                    attrCol.Add(new DynamicsAttribute(attrMetadata));
                }
            }
            else
            {
                attrCol = _connection2011.GetEntityAttributes(entity);
            }

            return ((IDynamicsAttribute[])attrCol.ToArray(typeof(IDynamicsAttribute)));
        }

        /// <summary>
        /// Retrieve the column representing the primary key for the specified entity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public string GetEntityPrimaryKey(string entity)
        {
            new ArrayList();

            if (!IsConnected())
                    throw new System.Exception("Cannot get entity primary key. Connection not available");


            // Only the entity definition is requested, not its attributes; the primary key name is
            // read from it.
            if (CRMVersion == VersionEnum.Crm4)
            {
                var request = new RetrieveEntityRequest
                    {
                        EntityItems = GarbeNix.TaskFactory.Dynamics.MetadataService.EntityItems.EntityOnly,
                        LogicalName = entity
                    };
                var response = (RetrieveEntityResponse) _metadataService.Execute(request);
                return (response.EntityMetadata.PrimaryKey);
            }

            return
                (_connection2011.GetEntityPrimaryKey( entity ));
        }

        /// <summary>
        /// Retrieve the columns indicated by within a FetchXml string. Internally, we call GetEntityAttributes repeatedling for the entity
        /// and any nested linked entities. For link entities the attribute's fetch name is prefixed with the link alias.
        /// </summary>
        /// <param name="fetchXML"></param>
        /// <returns></returns>
        public IDynamicsAttribute[] GetFetchAttributes(string fetchXML)
        {
            // Returns the attributes a fetch query selects: the root entity's listed columns, or
            // all of its columns when none are listed. It adds selected columns of link-entity
            // elements directly under the root, each with its FetchName prefixed by the link
            // alias.
            var attrCol = new ArrayList();

            if (!IsConnected())
                throw new System.Exception("Could not get Fetch attributes. Connection not available");

            var doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(fetchXML);

            // The root entity must be under a top-level fetch element, or root is null and the
            // next line throws.
            var root = (XmlElement)doc.SelectSingleNode("fetch/entity");
            IDynamicsAttribute[] allAttrs = GetEntityAttributes(root.GetAttribute("name"));

            // Attach all attributes from the root entity
            XmlNodeList attributes = root.SelectNodes("attribute");
            // With no attribute elements, for example when the query uses all-attributes, every
            // column of the root entity is returned.
            if (attributes.Count == 0)
            {
                attrCol.AddRange(allAttrs);
            }
            else
            {
                var attrList = new ArrayList();
                foreach (XmlElement attribute in attributes)
                {
                    attrList.Add(attribute.GetAttribute("name").ToLower());
                }

                foreach (IDynamicsAttribute tmpAttr in allAttrs)
                {
                    if (IsAttributeSelected(attrList, tmpAttr.Name))
                    {
                        attrCol.Add(tmpAttr);
                    }
                }
            }

            // Attach select attributes from linked entities
            XmlNodeList linkEntities = root.SelectNodes("link-entity");
            // Only link-entity elements directly under the root are read; deeper nesting is not
            // visited.
            foreach (XmlElement linkEntity in linkEntities)
            {
                string entityName = linkEntity.GetAttribute("name");
                string alias = linkEntity.GetAttribute("alias");
                if (string.IsNullOrEmpty(alias))
                {
                    // Without an alias, the link's "to" attribute serves as the prefix.
                    alias = linkEntity.GetAttribute("to");
                }

                // A link entity with no attribute elements selects none of its columns.
                var attrList = new ArrayList();
                foreach (XmlElement attribute in linkEntity.SelectNodes("attribute"))
                {
                    attrList.Add(attribute.GetAttribute("name").ToLower());
                }

                IDynamicsAttribute[] linkAttrs = GetEntityAttributes(entityName);
                foreach (var tmpAttr in linkAttrs)
                {
                    if (IsAttributeSelected(attrList, tmpAttr.Name))
                    {
                        // With alias "acc", a selected column "name" gets the FetchName
                        // "acc.name". This changes the attribute object just returned by
                        // GetEntityAttributes.
                        string name = string.Format("{0}.{1}", alias, tmpAttr.Name);
                        tmpAttr.FetchName = name;
                        attrCol.Add(tmpAttr);
                    }
                }
            }

            return ((IDynamicsAttribute[])attrCol.ToArray(typeof(IDynamicsAttribute)));
        }

        /// <summary>
        /// A selected name also brings in its derived columns: "ownerid" matches "ownerid",
        /// "owneridname", "owneridyominame", "owneriddsc" and "owneridtype".
        /// </summary>
        private bool IsAttributeSelected(ArrayList selectedList, string attrName)
        {
            attrName = attrName.ToLower();
            foreach (string val in selectedList)
            {
                if (attrName.Equals(val) || attrName.Equals(val + "name") || attrName.Equals(val + "yominame") || attrName.Equals(val + "dsc") || attrName.Equals(val + "type"))
                {
                    return (true);
                }
            }

            return (false);
        }

        /// <summary>
        /// For the three custom-create entities, the parent-id column counts as their key:
        /// campaignactivityid, campaignid and listid. All other entities report false.
        /// </summary>
        public static bool IsPrimaryKeyAttribute(string entity, string attribute)
        {
            var pkList = new Hashtable();
            pkList["campaignactivityitem"] = new[] { "campaignactivityid" };
            pkList["campaignitem"] = new[] { "campaignid" };
            pkList["listmember"] = new[] { "listid" };

            entity = entity.ToLower();

            if (!pkList.Contains(entity)) return false;


            var list = (string[])pkList[entity];
            return (Array.Exists(list, item => item.Equals(attribute, StringComparison.OrdinalIgnoreCase)));
        }


        /// <summary>
        /// Turns each child of the document element into a Hashtable from element name to element.
        /// When a result repeats an element name, the later element wins.
        /// </summary>
        private ArrayList GetEntityListFromDocument(XmlDocument document)
        {
            var entityList = new ArrayList();
            XmlNodeList results = document.DocumentElement.ChildNodes;
            var count = results.Count;
            for (var i = 0; i < count; i++)
            {
                var nodes = results[i].ChildNodes;
                var ht = new Hashtable();
                foreach (XmlElement node in nodes)
                {
                    ht[node.Name] = node;
                }
                entityList.Add(ht);
            }

            return (entityList);
        }

        /// <summary>
        /// Runs the query page by page, starting at page 1 with an empty cookie and continuing
        /// while the result says morerecords="1". Rows from all pages are collected into one array.
        /// </summary>
        private Hashtable[] GetDataFromCRMServer(string query)
        {
            var entityList = new ArrayList();
            var page = 1;
            var document = new XmlDocument();
            document.XmlResolver = null;
            // Goes through ExecuteFetch, so party lists are attached to each page as well.
            document.LoadXml(ExecuteFetch(string.Format(query, page, string.Empty)));
            entityList.AddRange(GetEntityListFromDocument(document));

            if (document.DocumentElement.GetAttribute("morerecords") == "1")
            {
                // Get all of our data assuming we have more!
                while (document.DocumentElement.GetAttribute("morerecords") == "1")
                {
                    page++;
                    // The cookie is taken as the attribute's InnerXml, which is the escaped text,
                    // so it can sit inside the query's quoted attribute; the same document is
                    // reloaded for each page.
                    document.LoadXml(ExecuteFetch(string.Format(query, page, document.DocumentElement.Attributes["paging-cookie"].InnerXml)));
                    entityList.AddRange(GetEntityListFromDocument(document));
                }
            }

            return ((Hashtable[])(entityList.ToArray(typeof(Hashtable))));
        }

        /// <summary>
        /// An empty or null input gives an empty string. Numeric text such as "1" becomes the
        /// state's invariant name when the entity has that state value; anything else is returned
        /// unchanged.
        /// </summary>
        internal string GetStateCodeFromEntity(string entity, string defaultStateCode)
        {
            if (string.IsNullOrEmpty(defaultStateCode))
                return (string.Empty);

            var code = defaultStateCode;

            Dictionary<string, string> list = GetListOfStateCodesFromEntity(entity);
            if (list.ContainsKey(code))
            {
                code = Convert.ToString(list[code]);
            }

            return code;
        }

        /// <summary>
        /// Value-to-name map of the entity's statecode options, built once per entity from the CRM
        /// 4.0 metadata proxy.
        /// </summary>
        private Dictionary<string, string> GetListOfStateCodesFromEntity(string entity)
        {
            EntityCache cache = GetOrCreateEntityDictionary()[entity];

            if (cache.StateCode == null)
            {
                var hash = new Dictionary<string, string>();

                var request = new RetrieveAttributeRequest
                {
                    EntityLogicalName = entity,
                    LogicalName = "statecode"
                };
                var response = (RetrieveAttributeResponse)_metadataService.Execute(request);
                var stateAttributeMetadata = (StateAttributeMetadata)response.AttributeMetadata;

                foreach (StateOption option in stateAttributeMetadata.Options)
                {
                    // Keyed by the value's text, so "1" maps to the invariant name of option 1;
                    // this is the reverse direction of GetEntityAndAttributeList's map.
                    hash[option.Value.Value.ToString()] = option.InvariantName;
                }

                cache.StateCode = hash;
            }

            return cache.StateCode;
        }

        /// <summary>
        /// A non-empty _connectionString overwrites each property with its value from the string,
        /// falling back to the current value. Otherwise each argument replaces the property only
        /// when it differs from its keep-current default.
        /// </summary>
        private void HydrateConnectionStringFromProperties(ServerTypeEnum depType, string serverHost,
                                                          string serverUser, string serverPwd, string orgName,
                                                          int serverTimeout, bool reuseSameConnection, bool connectionSharing,
                                                          string proxyHost, int proxyPort, string proxyUser, string proxyPwd)
        {
            if (!string.IsNullOrEmpty(_connectionString))
            {
                // The integer keys map back through the enum order written by the ConnectionString
                // getter, for example ServerType=0 for Premise and CRMVersion=1 for Crm2011.
                ServerType = (ServerTypeEnum)PropertyPersister.GetValueFromConnectionString<int>(_connectionString, "ServerType", (int)ServerType);
                ServerHost = PropertyPersister.GetValueFromConnectionString(_connectionString, "ServerHost", ServerHost);
                ServerUser = PropertyPersister.GetValueFromConnectionString(_connectionString, "ServerUser", ServerUser);
                ServerPassword = PropertyPersister.GetValueFromConnectionString(_connectionString, "ServerPassword", ServerPassword);
                OrganizationName = PropertyPersister.GetValueFromConnectionString(_connectionString, "OrganizationName", OrganizationName);
                ServerTimeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString<int>(_connectionString, "ServerTimeout", ServerTimeout));
                ReuseSameConnection = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString<bool>(_connectionString, "ReuseSameConnection", ReuseSameConnection));
                UseConnectionSharing = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString<bool>(_connectionString, "UseConnectionSharing", UseConnectionSharing));
                ProxyHost = PropertyPersister.GetValueFromConnectionString(_connectionString, "ProxyHost", ProxyHost);
                ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString<int>(_connectionString, "ProxyPort", ProxyPort));
                ProxyUser = PropertyPersister.GetValueFromConnectionString(_connectionString, "ProxyUser", ProxyUser);
                ProxyPassword = PropertyPersister.GetValueFromConnectionString(_connectionString, "ProxyPassword", ProxyPassword);
                CRMVersion = (VersionEnum)PropertyPersister.GetValueFromConnectionString<int>(_connectionString, "CRMVersion", (int)CRMVersion);
            }
            else
            {
                // Premise, empty strings, a timeout of 100 and a port of 0 all keep the current
                // values. A timeout argument of 30 would replace the current timeout, while 100
                // never does.
                ServerType = depType == ServerTypeEnum.Premise ? ServerType : depType;
                ServerHost = string.IsNullOrEmpty(serverHost) ? ServerHost : serverHost;
                ServerUser = string.IsNullOrEmpty(serverUser) ? ServerUser : serverUser;
                ServerPassword = string.IsNullOrEmpty(serverPwd) ? ServerPassword : serverPwd;
                OrganizationName = string.IsNullOrEmpty(orgName) ? OrganizationName : orgName;
                ServerTimeout = serverTimeout == 100 ? ServerTimeout : serverTimeout;
                // A true argument keeps the current ReuseSameConnection and a false one forces it
                // to false.
                ReuseSameConnection = reuseSameConnection ? ReuseSameConnection : reuseSameConnection;
                // The reverse of the line above: true forces connection sharing on, and false
                // keeps the current setting.
                UseConnectionSharing = !connectionSharing ? UseConnectionSharing : connectionSharing;
                ProxyHost = string.IsNullOrEmpty(proxyHost) ? ProxyHost : proxyHost;
                ProxyPort = proxyPort == 0 ? ProxyPort : proxyPort;
                ProxyUser = string.IsNullOrEmpty(proxyUser) ? ProxyUser : proxyUser;
                ProxyPassword = string.IsNullOrEmpty(proxyPwd) ? ProxyPassword : proxyPwd;
            }
        }

        /// <summary>
        /// Does nothing while ReuseSameConnection is true. Otherwise it drops the entity and
        /// type-code caches, closes the later-version connection, and disposes the three CRM 4.0
        /// proxies, so the next Connect starts over.
        /// </summary>
        public void Close()
        {
            if (!ReuseSameConnection)
            {
                _entityHashTable = null;
                _entityTypeCode = null;
                if (_connection2011 != null)
                {
                    _connection2011.Close();
                    _connection2011 = null;
                }
                if (_service != null)
                {
                    _service.Dispose();
                    _service = null;
                    _metadataService.Dispose();
                    _metadataService = null;
                    _discoService.Dispose();
                    _discoService = null;
                }
            }
        }

        /// <summary>
        /// The entities that CheckAndRunCustomCreate creates through dedicated requests;
        /// IsAttributeUpdateable also reports none of their columns as updateable.
        /// </summary>
        static string[] _customCreateEntities = new string[] { "campaignactivityitem", "campaignitem", "listmember" };
    }
}
