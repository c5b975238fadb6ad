/*
 * Manages one connection to a CRM server. It keeps the server, credential, proxy and version
 * settings, which can be parsed from or rendered to a connection string, and it runs create,
 * update, upsert, delete, fetch and metadata calls against that server. For the Crm4 version,
 * Connect builds three SOAP proxies (entity service, metadata service, discovery service) and the
 * Crm4 branches build their requests here. For every other version, the work is handed to a
 * Dynamics2011Service helper. Most public operations first check IsConnected and then branch on
 * CRMVersion. Entity metadata, type-code names and option sets are fetched lazily and cached until
 * Close clears them, which it does only when ReuseSameConnection is false. Fetch results can be
 * enriched with activity-party values taken from a second, paged fetch filtered on the activity
 * ids found in the first result.
 */
#pragma warning disable 1591

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Net;
    using System.Reflection;
    using System.Text;
    using System.Xml;

    using CrmService = GarbeNix.TaskFactory.Dynamics.CRMService;
    using DescriptionAttribute = System.ComponentModel.DescriptionAttribute;
    using DiscoveryService = GarbeNix.TaskFactory.Dynamics.CRMDiscoveryService;
    using DynamicsView = GarbeNix.TaskFactory.ConnectionManagers.DynamicsConnectionManager.DynamicsView;
    using Guid = System.Guid;
    using MetadataService = GarbeNix.TaskFactory.Dynamics.MetadataService;

    /// <summary>
    /// State is split by CRMVersion. The three proxy fields and _orgList serve only the Crm4 path,
    /// _connectionManagerHelper2011 serves every other version, and the metadata and option-set
    /// caches serve both. No member takes a lock, so each shared cache is filled by whichever call
    /// first needs it.
    /// </summary>
    public class DynamicsConnection
    {
        #region Property Backing Fields

        private bool _UseConnectionSharing;
        private ServerTypeEnum _ServerType;
        private VersionEnum _CRMVersion;
        /// <summary>
        /// Discovery proxy, used on the Crm4 path to list organizations and get tickets. It is
        /// created, disposed and nulled together with _serviceProxy and _metadataProxy, so code
        /// that tests only _serviceProxy relies on all three matching.
        /// </summary>
        private DiscoveryService.CrmDiscoveryService _discoveryServiceProxy;
        /// <summary>
        /// Lazy cache keyed by entity logical name. _GetEntityMetadata fills it on first use and
        /// Close resets it to null. Methods that index it with an unknown name get
        /// KeyNotFoundException from the dictionary indexer.
        /// </summary>
        private Dictionary<string, DynamicsEntityMetadata> _entityMetadata;
        /// <summary>
        /// Lazy map from entity type code to entity name. The first GetOptionSetValues_Crm2011 call
        /// fills it, and Close clears it.
        /// </summary>
        private Dictionary<int, string> _optionSetValues;
        private MetadataServiceSupreme _metadataProxy;
        /// <summary>
        /// Organization list returned by the discovery service. Each connect routine fills it
        /// before any organization lookup, and _GetOrganizationDetail scans it by friendly name.
        /// </summary>
        private DiscoveryService.OrganizationDetail[] _orgList;
        private int _ProxyPort;
        /// <summary>
        /// Proxy for the entity service on the Crm4 path. Its CrmAuthenticationTokenValue is the
        /// token that _InternalConnect later copies into the metadata proxy.
        /// </summary>
        private CrmServiceSupreme _serviceProxy;
        /// <summary>
        /// Non-null means a non-Crm4 connection was made. Connect sets it, Connect resets it on
        /// failure, and Close drops it. Every non-Crm4 branch dereferences it, so those branches
        /// need Connect to have succeeded first.
        /// </summary>
        private Dynamics2011Service _connectionManagerHelper2011;
        /// <summary>
        /// _FillActivityPartyAttributes compares this value with each attribute's
        /// DynamicsAttributeType to choose which fetched attributes get activity-party values
        /// filled in.
        /// </summary>
        private const int ActivityPartyAttributeType = 11;
        /// <summary>
        /// The raw string last given to the ConnectionString setter, with null stored as empty.
        /// Only _ParseConnectionString reads it. The ConnectionString getter ignores it and
        /// rebuilds a string from the current properties.
        /// </summary>
        internal string _ConnectionString = string.Empty;
        /// <summary>
        /// Filled only by _ConnectHosted (from the organization's service host) and by the login
        /// manager in _ConnectLive. The premise path leaves it empty.
        /// </summary>
        private string _navigationCredentials = string.Empty;
        private string _navigationUrl = string.Empty;
        private string _OrganizationName = string.Empty;
        private string _ProxyHost = string.Empty;
        private string _ProxyPassword = string.Empty;
        private string _ProxyUser = string.Empty;
        /// <summary>
        /// Defaults to true, which makes Close do nothing. Caches, proxies and helper then survive
        /// Close, and a later Connect returns at once because IsConnected still holds.
        /// </summary>
        private bool _ReuseSameConnection = true;
        private string _ServerHost = string.Empty;
        private string _ServerPassword = string.Empty;
        /// <summary>
        /// Time limit in seconds. _InternalConnect multiplies it by 1000 for the proxies, so the
        /// default 100 becomes 100000 ms. The value 100 is also the "no change" sentinel in
        /// _ParseConnectionString.
        /// </summary>
        private int _ServerTimeout = 100;
        private string _ServerUser = string.Empty;

        /// <summary>
        /// Entity names compared case-insensitively by _HaveGenericAttribute. On the Crm4 path,
        /// GetEntityList always includes an entity in this list, whatever privilege is requested.
        /// </summary>
        internal static string[] GenericAttributeEntities = new string[]
        {
            "<unreadable:57730>",
            "<unreadable:55168>",
            "<unreadable:55209>",
            "<unreadable:55234>",
            "<unreadable:55069>",
            "<unreadable:56643>"
        };

        /// <summary>
        /// Maps an activity-party attribute name to a participation type code. Several codes appear
        /// under two names (1, 10, 11 and 12), so either name selects the same parties.
        /// IsActivityPartyType lower-cases and trims its input before the lookup.
        /// _GetParticipationTypes looks the name up exactly as given.
        /// </summary>
        private static Dictionary<string, int> ActivityPartyParticipationTypes = new Dictionary<string, int>()
        {
            { "<unreadable:57775>", 1 },
            { "<unreadable:57788>", 1 },
            { "<unreadable:57436>", 2 },
            { "<unreadable:57797>", 3 },
            { "<unreadable:57802>", 4 },
            { "<unreadable:57809>", 5 },
            { "<unreadable:57844>", 6 },
            { "<unreadable:57879>", 7 },
            { "<unreadable:57898>", 8 },
            { "<unreadable:205>", 9 },
            { "<unreadable:57917>", 10 },
            { "<unreadable:57934>", 10 },
            { "<unreadable:57953>", 11 },
            { "<unreadable:57970>", 11 },
            { "<unreadable:57989>", 12 },
            { "<unreadable:58004>", 12 }
        };

        /// <summary>
        /// The order matters. _InternalUpdateEntityRecord walks this array front to back and sends
        /// one follow-up request per entry that _CreateRequest2011 can build, so the first entry's
        /// state change runs before any owner or parent change. IsAttributeUpdateable accepts only
        /// these names, after lower-casing the attribute.
        /// </summary>
        private static string[] UpdatableAttributes = new string[]
        {
            "<unreadable:51800>",
            "parentcustomeridname",
            "parentsystemuser",
            "parentbusiness",
            "parentbusinessunit"
        };

        /// <summary>
        /// Relationship entities that are written through add and remove requests instead of
        /// ordinary create, update and delete. IsAttributeUpdateable rejects every attribute of
        /// these entities, and _ActivityParty2011 routes their creates. Membership is tested with
        /// exact, case-sensitive matching.
        /// </summary>
        private static string[] NonUpdateableEntities = new string[]
        {
            "<unreadable:55168>",
            "<unreadable:55209>",
            "<unreadable:55234>"
        };

        #endregion

        #region Constructor

        /// <summary>
        /// Every setting starts at its field initializer. Nothing touches the network until Connect
        /// is called.
        /// </summary>
        public DynamicsConnection()
        {
        }

        #endregion

        #region Properties

        public bool UseConnectionSharing
        {
            get
            {
                return _UseConnectionSharing;
            }

            set
            {
                _UseConnectionSharing = value;
            }
        }

        /// <summary>
        /// The getter and setter are not inverses. The getter renders the current properties,
        /// passwords included, while the setter only stores the raw text and reparses it into the
        /// properties.
        /// </summary>
        public string ConnectionString
        {
            get
            {
                // The arguments fill positions 0 to 12 of the format string in the order listed.
                // ServerType and CRMVersion are written as integers, so _ParseConnectionString's
                // integer cast restores them.
                return string.Format("<unreadable:51974>", (int)ServerType, ServerHost, ServerUser, OrganizationName, ServerTimeout,
                    ReuseSameConnection, UseConnectionSharing, ProxyHost, ProxyPort, ProxyUser, ServerPassword, ProxyPassword, (int)CRMVersion);
            }

            set
            {
                _ConnectionString = value;
                // Null is stored as empty so _ParseConnectionString takes its argument-merge
                // branch.
                if (_ConnectionString == null)
                {
                    _ConnectionString = "";
                }

                // Every argument here equals the merge branch's "keep current" sentinel (Premise,
                // empty strings, 100, true, false, 0). Assigning null or an empty string therefore
                // leaves all properties unchanged, while a non-empty string is read key by key.
                _ParseConnectionString(ServerTypeEnum.Premise, "", "", "", "", 100, true, false, "", 0, "", "");
            }
        }

        public ServerTypeEnum ServerType
        {
            get
            {
                return _ServerType;
            }

            set
            {
                _ServerType = value;
            }
        }

        public VersionEnum CRMVersion
        {
            get
            {
                return _CRMVersion;
            }

            set
            {
                _CRMVersion = value;
            }
        }

        public string OrganizationName
        {
            get
            {
                return _OrganizationName;
            }

            set
            {
                _OrganizationName = value;
            }
        }

        public string ProxyHost
        {
            get
            {
                return _ProxyHost;
            }

            set
            {
                _ProxyHost = value;
            }
        }

        public string ProxyPassword
        {
            get
            {
                return _ProxyPassword;
            }

            set
            {
                _ProxyPassword = value;
            }
        }

        public int ProxyPort
        {
            get
            {
                return _ProxyPort;
            }

            set
            {
                _ProxyPort = value;
            }
        }

        public string ProxyUser
        {
            get
            {
                return _ProxyUser;
            }

            set
            {
                _ProxyUser = value;
            }
        }

        public bool ReuseSameConnection
        {
            get
            {
                return _ReuseSameConnection;
            }

            set
            {
                _ReuseSameConnection = value;
            }
        }

        public string ServerHost
        {
            get
            {
                return _ServerHost;
            }

            set
            {
                _ServerHost = value;
            }
        }

        public string ServerPassword
        {
            get
            {
                return _ServerPassword;
            }

            set
            {
                _ServerPassword = value;
            }
        }

        public int ServerTimeout
        {
            get
            {
                return _ServerTimeout;
            }

            set
            {
                _ServerTimeout = value;
            }
        }

        public string ServerUser
        {
            get
            {
                return _ServerUser;
            }

            set
            {
                _ServerUser = value;
            }
        }

        #endregion

        /// <summary>
        /// Precondition: a connect routine has already filled _orgList. The scan returns the first
        /// organization whose FriendlyName equals OrganizationName ignoring case, so "Sales"
        /// matches "SALES". The method throws when no entry matches, and that aborts the connect
        /// routine that called it.
        /// </summary>
        private DiscoveryService.OrganizationDetail _GetOrganizationDetail()
        {
            DiscoveryService.OrganizationDetail organization = null;
            foreach (DiscoveryService.OrganizationDetail detail in _orgList)
            {
                if (detail.FriendlyName.Equals(OrganizationName, StringComparison.OrdinalIgnoreCase))
                {
                    organization = detail;
                    break;
                }
            }

            if (organization == null)
            {
                throw new Exception(string.Format("<unreadable:52434>", OrganizationName));
            }

            return organization;
        }

        /// <summary>
        /// On Crm4 this returns the friendly names in discovery order, or an empty array if no
        /// connect routine has filled _orgList yet. Other versions go straight to the helper, which
        /// Connect must already have created.
        /// </summary>
        public string[] GetOrganizations()
        {
            ArrayList organizationNames = new ArrayList();
            if (CRMVersion == VersionEnum.Crm4)
            {
                if (_orgList != null)
                {
                    foreach (DiscoveryService.OrganizationDetail detail in _orgList)
                    {
                        organizationNames.Add(detail.FriendlyName);
                    }
                }
            }
            else
            {
                return _connectionManagerHelper2011.GetOrganizationNames();
            }

            return (string[])organizationNames.ToArray(typeof(string));
        }

        /// <summary>
        /// Points the discovery proxy at ServerHost, picks credentials, downloads the organization
        /// list and attaches a token with AuthenticationType 0. When OrganizationName is empty, the
        /// service and metadata URLs keep their constructor defaults and only GetOrganizations is
        /// useful afterwards.
        /// </summary>
        private void _ConnectPremise()
        {
            _discoveryServiceProxy.Url = _BuildUrl(string.Format("<unreadable:52517>", ServerHost));
            // The chained assignment gives the same flag to all three proxies. An empty ServerUser
            // means the process's default credentials are sent. The if on the next line reads the
            // flag back from one proxy.
            _serviceProxy.UseDefaultCredentials = _metadataProxy.UseDefaultCredentials = _discoveryServiceProxy.UseDefaultCredentials = string.IsNullOrEmpty(ServerUser);
            if (!_serviceProxy.UseDefaultCredentials)
            {
                string[] userParts = ServerUser.Split(new char[] { '\\' });
                string domain = string.Empty;
                string userName = string.Empty;
                // The user is split on the backslash. "CORP\jdoe" gives domain "CORP" and user
                // "jdoe", and "jdoe" gives user "jdoe" with an empty domain. Input with two or
                // more backslashes matches no case and leaves both empty, so only the password is
                // sent.
                switch (userParts.Length)
                {
                    case 1:
                        userName = userParts[0];
                        break;
                    case 2:
                        domain = userParts[0];
                        userName = userParts[1];
                        break;
                }

                NetworkCredential credential = new NetworkCredential(userName, ServerPassword, domain);
                _serviceProxy.Credentials = _metadataProxy.Credentials = _discoveryServiceProxy.Credentials = credential;
            }

            DiscoveryService.RetrieveOrganizationsRequest organizationsRequest = new DiscoveryService.RetrieveOrganizationsRequest();
            DiscoveryService.RetrieveOrganizationsResponse organizationsResponse = (DiscoveryService.RetrieveOrganizationsResponse)_discoveryServiceProxy.Execute(organizationsRequest);
            _orgList = organizationsResponse.OrganizationDetails;

            // The token is attached before the organization lookup. The later assignment to
            // OrganizationName is made on this same attached object, so the proxy sees it without
            // a second assignment.
            CrmService.CrmAuthenticationToken token = new CrmService.CrmAuthenticationToken() { AuthenticationType = 0 };
            _serviceProxy.CrmAuthenticationTokenValue = token;
            if (!string.IsNullOrEmpty(OrganizationName))
            {
                DiscoveryService.OrganizationDetail organization = _GetOrganizationDetail();
                token.OrganizationName = organization.OrganizationName;
                _serviceProxy.Url = organization.CrmServiceUrl;
                _metadataProxy.Url = organization.CrmMetadataServiceUrl;
            }
        }

        private void _ConnectHosted()
        {
            // Unlike the premise path, no NetworkCredential is set. The user name and password
            // travel inside the discovery requests themselves.
            _discoveryServiceProxy.Url = _BuildUrl(string.Format("<unreadable:52618>", ServerHost), "<unreadable:37497>");
            DiscoveryService.RetrieveOrganizationsRequest organizationsRequest = new DiscoveryService.RetrieveOrganizationsRequest() { UserId = ServerUser, Password = ServerPassword };
            DiscoveryService.RetrieveOrganizationsResponse organizationsResponse = (DiscoveryService.RetrieveOrganizationsResponse)_discoveryServiceProxy.Execute(organizationsRequest);
            _orgList = organizationsResponse.OrganizationDetails;

            // AuthenticationType 2 is carried over unchanged to the metadata token by
            // _InternalConnect, together with the ticket obtained below.
            CrmService.CrmAuthenticationToken token = new CrmService.CrmAuthenticationToken() { AuthenticationType = 2 };
            _serviceProxy.CrmAuthenticationTokenValue = token;
            if (!string.IsNullOrEmpty(OrganizationName))
            {
                DiscoveryService.OrganizationDetail organization = _GetOrganizationDetail();
                // Hosted access needs a per-organization ticket. The discovery service returns the
                // ticket and the organization name to put into the token, which the next lines
                // copy over.
                DiscoveryService.RetrieveCrmTicketRequest ticketRequest = new DiscoveryService.RetrieveCrmTicketRequest()
                {
                    OrganizationName = organization.OrganizationName,
                    UserId = ServerUser,
                    Password = ServerPassword
                };
                DiscoveryService.RetrieveCrmTicketResponse ticketResponse = (DiscoveryService.RetrieveCrmTicketResponse)_discoveryServiceProxy.Execute(ticketRequest);
                token.OrganizationName = ticketResponse.OrganizationDetail.OrganizationName;
                token.CrmTicket = ticketResponse.CrmTicket;
                _serviceProxy.Url = organization.CrmServiceUrl;
                _metadataProxy.Url = organization.CrmMetadataServiceUrl;
                // new Uri throws UriFormatException when CrmServiceUrl is not an absolute URI,
                // which aborts the connect. Only the host part of that URL goes into the
                // navigation URL.
                _navigationUrl = string.Format("<unreadable:52723>", new Uri(organization.CrmServiceUrl).Host);
                _navigationCredentials = string.Format("<unreadable:52770>", ServerUser, ServerPassword);
            }
        }

        private void _ConnectLive()
        {
            // Each proxy keeps the Url its constructor set, and one fixed substring of it is
            // replaced with ServerHost. No _BuildUrl prefixing is done on this path.
            _serviceProxy.Url = _serviceProxy.Url.Replace("<unreadable:52833>", ServerHost);
            _metadataProxy.Url = _metadataProxy.Url.Replace("<unreadable:52833>", ServerHost);
            _discoveryServiceProxy.Url = _discoveryServiceProxy.Url.Replace("<unreadable:52833>", ServerHost);

            // The policy has to be retrieved first because Logon needs it to obtain the passport
            // ticket used by both discovery calls below.
            DiscoveryService.RetrievePolicyResponse policyResponse = (DiscoveryService.RetrievePolicyResponse)_discoveryServiceProxy.Execute(new DiscoveryService.RetrievePolicyRequest());
            string passportTicket = string.Empty;
            // The using block disposes the login manager once it has produced the ticket and
            // written the navigation URL and credentials through the ref arguments.
            using (LiveIDLoginManager loginManager = new LiveIDLoginManager())
            {
                passportTicket = loginManager.Logon(ServerUser, ServerPassword, ServerHost, policyResponse.Policy, "<unreadable:52866>", ServerTimeout);
                loginManager.GetNavigationData(string.Empty, string.Empty, ref _navigationUrl, ref _navigationCredentials);
            }

            DiscoveryService.RetrieveOrganizationsRequest organizationsRequest = new DiscoveryService.RetrieveOrganizationsRequest() { PassportTicket = passportTicket };
            DiscoveryService.RetrieveOrganizationsResponse organizationsResponse = (DiscoveryService.RetrieveOrganizationsResponse)_discoveryServiceProxy.Execute(organizationsRequest);
            _orgList = organizationsResponse.OrganizationDetails;

            // AuthenticationType 1 is stored on the token. The ticket and organization name are
            // added only when OrganizationName is set, as in the hosted path.
            CrmService.CrmAuthenticationToken token = new CrmService.CrmAuthenticationToken() { AuthenticationType = 1 };
            _serviceProxy.CrmAuthenticationTokenValue = token;
            if (!string.IsNullOrEmpty(OrganizationName))
            {
                DiscoveryService.OrganizationDetail organization = _GetOrganizationDetail();
                DiscoveryService.RetrieveCrmTicketRequest ticketRequest = new DiscoveryService.RetrieveCrmTicketRequest()
                {
                    OrganizationName = organization.OrganizationName,
                    PassportTicket = passportTicket
                };
                DiscoveryService.RetrieveCrmTicketResponse ticketResponse = (DiscoveryService.RetrieveCrmTicketResponse)_discoveryServiceProxy.Execute(ticketRequest);
                token.OrganizationName = ticketResponse.OrganizationDetail.OrganizationName;
                token.CrmTicket = ticketResponse.CrmTicket;
                _serviceProxy.Url = organization.CrmServiceUrl;
                _metadataProxy.Url = organization.CrmMetadataServiceUrl;
            }
        }

        /// <summary>
        /// This reports only whether connection objects exist, not whether the server is reachable.
        /// A non-null helper (non-Crm4) or a non-null entity-service proxy (Crm4) counts as
        /// connected. After a failed Connect, both are null and this returns false.
        /// </summary>
        public bool IsConnected()
        {
            if (_connectionManagerHelper2011 == null)
            {
                if (_serviceProxy == null)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// This is the same as calling the two-argument overload with the default scheme text.
        /// </summary>
        internal static string _BuildUrl(string url)
        {
            return _BuildUrl(url, "<unreadable:37497>");
        }

        /// <summary>
        /// Prefixes the scheme and separator unless the URL already starts with the fixed prefix,
        /// so a host such as "crm01" gets a scheme added while a full URL is returned unchanged.
        /// The check is case-sensitive.
        /// </summary>
        internal static string _BuildUrl(string url, string scheme)
        {
            string result = url;
            if (!result.StartsWith("<unreadable:37497>"))
            {
                result = scheme + "<unreadable:52962>" + result;
            }

            return result;
        }

        /// <summary>
        /// Builds fresh proxies on every call, applies the shared options, runs the connect routine
        /// for ServerType and copies the resulting token into the metadata proxy. A failure
        /// anywhere leaves all three proxy fields null.
        /// </summary>
        private void _InternalConnect()
        {
            _serviceProxy = new CrmServiceSupreme();
            _metadataProxy = new MetadataServiceSupreme();
            _discoveryServiceProxy = new DiscoveryService.CrmDiscoveryService();
            try
            {
                _serviceProxy.UserAgent = _metadataProxy.UserAgent = _discoveryServiceProxy.UserAgent = "<unreadable:52969>";
                // Seconds become milliseconds. A ServerTimeout of 30 gives 30000 ms on all three
                // proxies.
                _serviceProxy.Timeout = _metadataProxy.Timeout = _discoveryServiceProxy.Timeout = ServerTimeout * 1000;
                _serviceProxy.PreAuthenticate = _metadataProxy.PreAuthenticate = _discoveryServiceProxy.PreAuthenticate = true;
                _serviceProxy.UnsafeAuthenticatedConnectionSharing = _metadataProxy.UnsafeAuthenticatedConnectionSharing = _discoveryServiceProxy.UnsafeAuthenticatedConnectionSharing = UseConnectionSharing;
                // The connection group name is set only when sharing is enabled, which keeps
                // shared authenticated connections inside one named group.
                if (UseConnectionSharing)
                {
                    _serviceProxy.ConnectionGroupName = _metadataProxy.ConnectionGroupName = _discoveryServiceProxy.ConnectionGroupName = "<unreadable:53014>";
                }

                // The proxy settings are used only when ProxyHost is non-empty, and the same
                // WebProxy object is shared by all three service proxies. Without a ProxyUser the
                // proxy authenticates with the default credentials.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    WebProxy proxy = new WebProxy(ProxyHost, ProxyPort);
                    if (string.IsNullOrEmpty(ProxyUser))
                    {
                        proxy.UseDefaultCredentials = true;
                    }
                    else
                    {
                        proxy.Credentials = new NetworkCredential(ProxyUser, ProxyPassword);
                    }

                    _serviceProxy.Proxy = _metadataProxy.Proxy = _discoveryServiceProxy.Proxy = proxy;
                }

                // ServerTypeEnum.Office365 has no case here. Selecting it on the Crm4 path reaches
                // the default branch and throws, and the catch below then disposes the proxies.
                switch (ServerType)
                {
                    case ServerTypeEnum.Premise:
                        _ConnectPremise();
                        break;
                    case ServerTypeEnum.Live:
                        _ConnectLive();
                        break;
                    case ServerTypeEnum.Hosted:
                        _ConnectHosted();
                        break;
                    default:
                        throw new Exception("<unreadable:53029>");
                }

                // The metadata service has its own generated token type, so the three fields are
                // copied from the entity-service token. The copy has to come after the connect
                // routine, which is what sets OrganizationName and CrmTicket.
                MetadataService.CrmAuthenticationToken metadataToken = new MetadataService.CrmAuthenticationToken()
                {
                    AuthenticationType = _serviceProxy.CrmAuthenticationTokenValue.AuthenticationType,
                    OrganizationName = _serviceProxy.CrmAuthenticationTokenValue.OrganizationName,
                    CrmTicket = _serviceProxy.CrmAuthenticationTokenValue.CrmTicket
                };
                _metadataProxy.CrmAuthenticationTokenValue = metadataToken;
            }
            catch (Exception)
            {
                // All three proxies are disposed and nulled so that IsConnected reports false and
                // a retry starts clean. The bare throw rethrows the original exception with its
                // stack trace.
                _serviceProxy.Dispose();
                _serviceProxy = null;
                _metadataProxy.Dispose();
                _metadataProxy = null;
                _discoveryServiceProxy.Dispose();
                _discoveryServiceProxy = null;
                throw;
            }
        }

        /// <summary>
        /// Determines if a field of a given entity is updatable
        /// </summary>
        /// <param name="entity">the logical name of the entity being updated</param>
        /// <param name="attribute">the logical name of the field to be updated</param>
        /// <returns>true of the field is updatable, otherwise false</returns>
        public static bool IsAttributeUpdateable(string entity, string attribute)
        {
            // Entity membership uses exact case, while the attribute is lower-cased. ("account",
            // "ParentSystemUser") becomes "parentsystemuser" and returns true. Any attribute of an
            // entity in NonUpdateableEntities returns false. A null attribute throws
            // NullReferenceException at ToLower.
            if (NonUpdateableEntities.Contains(entity))
            {
                return false;
            }

            return UpdatableAttributes.Contains(attribute.ToLower());
        }

        /// <summary>
        /// Determines if a field of a given entity is createable
        /// </summary>
        /// <param name="entity">the logical name of the entity to create</param>
        /// <param name="attribute">the logical name of the field to set</param>
        /// <returns>true if the field is createable through the api, otherwise false</returns>
        public static bool IsAttributeCreateable(string entity, string attribute)
        {
            // The lookup table is rebuilt on every call and holds a single entity, whose five
            // listed attributes are the only entity-specific attributes that count as creatable.
            Hashtable CombinedKeys = new Hashtable();
            CombinedKeys["<unreadable:55069>"] = new string[]
            {
                "<unreadable:55088>",
                "<unreadable:55115>",
                "<unreadable:55144>",
                "owningteam",
                "<unreadable:55157>"
            };

            entity = entity.ToLower();
            // This check runs before the entity check. The same attribute name that heads
            // UpdatableAttributes counts as creatable for every entity, compared ignoring case.
            if (attribute.Equals("<unreadable:51800>", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            // An entity outside the table makes the method return false for every attribute except
            // the one accepted above. For the keyed entity, "OwningTeam" matches "owningteam"
            // because Array.Exists compares ignoring case.
            if (!CombinedKeys.Contains(entity))
            {
                return false;
            }

            var keys = (string[])CombinedKeys[entity];
            return Array.Exists(keys, delegate (string key) { return key.Equals(attribute, StringComparison.OrdinalIgnoreCase); });
        }

        /// <summary>
        /// Determines if a field of a given entity is a primary key
        /// </summary>
        /// <param name="entity">the logical name of the entity to check</param>
        /// <param name="attribute">the logical name of the field to check</param>
        /// <returns>true if the field is as primary key</returns>
        public static bool IsPrimaryKeyAttribute(string entity, string attribute)
        {
            // Only three entities have entries, each with one key column. For any other entity
            // this returns false, even for that entity's real primary key.
            Hashtable CombinedKeys = new Hashtable();
            CombinedKeys["<unreadable:55168>"] = new string[] { "<unreadable:55255>" };
            CombinedKeys["<unreadable:55209>"] = new string[] { "<unreadable:55396>" };
            CombinedKeys["<unreadable:55234>"] = new string[] { "<unreadable:55446>" };

            entity = entity.ToLower();
            if (!CombinedKeys.Contains(entity))
            {
                return false;
            }

            var keys = (string[])CombinedKeys[entity];
            return Array.Exists(keys, delegate (string key) { return key.Equals(attribute, StringComparison.OrdinalIgnoreCase); });
        }

        /// <summary>
        /// Calling Connect again while connected does nothing, so changed settings take effect only
        /// after Close releases the objects (which needs ReuseSameConnection false). Crm4 builds
        /// the SOAP proxies. Other versions build a helper, passing this instance so the helper can
        /// read the settings.
        /// </summary>
        public void Connect()
        {
            if (IsConnected())
            {
                return;
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                _InternalConnect();
                return;
            }
            _connectionManagerHelper2011 = new Dynamics2011Service(this);
            try
            {
                _connectionManagerHelper2011.Connect();
            }
            catch
            {
                // Resetting the helper to null keeps IsConnected false after a failed connect, so
                // the next Connect tries again. The bare throw keeps the original exception.
                _connectionManagerHelper2011 = null;
                throw;
            }
        }

        /// <summary>
        /// The version picks the entity implementation. Only the non-Crm4 type receives a reference
        /// back to this connection.
        /// </summary>
        public IDynamicsEntity CreateEntityObject(string name)
        {
            if (CRMVersion == VersionEnum.Crm4)
            {
                return new DynamicsEntity(name);
            }

            return new DynamicsEntity2011(name, this);
        }

        /// <summary>
        /// The four Get*Action methods return null on Crm4, so any caller that builds an
        /// ExecuteMultipleCollection must skip null actions or avoid Crm4 entirely. Other versions
        /// let the helper build the action without sending it.
        /// </summary>
        public ExecuteMultipleAction GetCreateEntityAction(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                return _connectionManagerHelper2011.CreateInsertAction(entity, detectDuplicate, primaryKeyToIgnore);
            }

            return null;
        }

        public ExecuteMultipleAction GetDeleteEntityAction(IDynamicsEntity entity)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                return _connectionManagerHelper2011.CreateDeleteAction(entity);
            }

            return null;
        }

        public ExecuteMultipleAction GetUpdateEntityAction(IDynamicsEntity entity, bool detectDuplicate)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                return _connectionManagerHelper2011.CreateWriteAction(entity, detectDuplicate);
            }

            return null;
        }

        public ExecuteMultipleAction GetUpsertEntityAction(IDynamicsEntity entity, bool detectDuplicate)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                return _connectionManagerHelper2011.CreateUpsertAction(entity, detectDuplicate);
            }

            return null;
        }

        /// <summary>
        /// On Crm4 this does nothing and the collection is left untouched. Otherwise the helper
        /// receives the collection by ref and may replace it, for example with one that carries the
        /// results.
        /// </summary>
        public void ExecuteActions(ref ExecuteMultipleCollection actions)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                _connectionManagerHelper2011.ExecuteMultiple(ref actions);
            }
        }

        /// <summary>
        /// Same contract as ExecuteActions, with the helper told whether duplicate records should
        /// be detected.
        /// </summary>
        public void ExecuteUpsertActions(ref ExecuteMultipleCollection actions, bool detectDuplicateRecords)
        {
            if (CRMVersion != VersionEnum.Crm4)
            {
                _connectionManagerHelper2011.ExecuteWithDuplicateHandling(ref actions, detectDuplicateRecords);
            }
        }

        /// <summary>
        /// The record id comes back as its Guid string in the default hyphenated format. On Crm4, a
        /// relationship entity returns the id of its added item, not of a new record.
        /// </summary>
        public string CreateEntityRecord(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            Guid guid = Guid.Empty;

            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                guid = _InternalCreateEntityRecord(entity, detectDuplicate, primaryKeyToIgnore);
            }
            else
            {
                guid = _connectionManagerHelper2011.InsertEntity(entity, detectDuplicate, primaryKeyToIgnore);
            }

            return guid.ToString();
        }

        /// <summary>
        /// On Crm4, _InternalDeleteEntityRecord first tries the relationship removal requests and
        /// falls back to a normal delete by primary key.
        /// </summary>
        public void DeleteEntityRecord(IDynamicsEntity entity)
        {
            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                _InternalDeleteEntityRecord(entity);
            }
            else
            {
                _connectionManagerHelper2011.DeleteEntity(entity);
            }
        }

        /// <summary>
        /// On Crm4, the presence of a primary-key value chooses between update and create, and a
        /// detected duplicate can turn a create into an update of the matching record.
        /// </summary>
        public string UpsertEntityRecord(IDynamicsEntity entity, bool detectDuplicateRecords)
        {
            Guid guid = Guid.Empty;

            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                guid = _InternalUpsertEntityRecord(entity, detectDuplicateRecords);
            }
            else
            {
                guid = _connectionManagerHelper2011.UpsertEntity(entity, detectDuplicateRecords);
            }
            return guid.ToString();
        }

        /// <summary>
        /// On Crm4, the entity must carry its primary-key value, which is also the id returned.
        /// </summary>
        public string UpdateEntityRecord(IDynamicsEntity entity, bool detectDuplicate)
        {
            Guid guid = Guid.Empty;

            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                guid = _InternalUpdateEntityRecord(entity, detectDuplicate);
            }
            else
            {
                guid = _connectionManagerHelper2011.WriteEntity(entity, detectDuplicate);
            }

            return guid.ToString();
        }

        /// <summary>
        /// On Crm4, each enum member maps to its own proxy. Any other value, including
        /// default(ServiceTypeEnum), which is 0, throws. The proxies are returned typed as object,
        /// so callers cast to CrmServiceSupreme to reach its wrapped Execute.
        /// </summary>
        public object GetServiceObject(ServiceTypeEnum service)
        {
            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                switch (service)
                {
                    case ServiceTypeEnum.CrmService:
                        return _serviceProxy;
                    case ServiceTypeEnum.MetadataService:
                        return _metadataProxy;
                    case ServiceTypeEnum.DiscoveryService:
                        return _discoveryServiceProxy;
                    default:
                        throw new Exception("Invalid service type specified.");
                }
            }

            return _connectionManagerHelper2011.GetService(service);
        }

        /// <summary>
        /// Builds a map from entity type code to entity logical name out of the cached metadata. It
        /// is rebuilt on every call, and when two entities share a code the one enumerated later
        /// wins.
        /// </summary>
        internal Dictionary<int, string> GetOptionSetValues_Crm4()
        {
            Dictionary<int, string> entityNamesByTypeCode = new Dictionary<int, string>();
            foreach (DynamicsEntityMetadata dynamicsEntityMetadata in _GetEntityMetadata().Values)
            {
                MetadataService.EntityMetadata entityMetadata = (MetadataService.EntityMetadata)dynamicsEntityMetadata.entityMetadata;
                entityNamesByTypeCode[entityMetadata.ObjectTypeCode.Value] = dynamicsEntityMetadata.Name;
            }
            return entityNamesByTypeCode;
        }

        /// <summary>
        /// This rebuilds the whole type-code map on every call before looking up the code stored
        /// for the given entity name.
        /// </summary>
        internal int GetOptionSetValues_Crm4(string value)
        {
            return GetOptionSetValues_Crm4().GetKeyForValue(value);
        }

        /// <summary>
        /// Despite the parameter name, the argument is a type code. The cache is filled once from
        /// whichever source matches CRMVersion, and a code that is missing from it throws
        /// KeyNotFoundException from the dictionary indexer.
        /// </summary>
        internal string GetOptionSetValues_Crm2011(int status)
        {
            if (_optionSetValues == null)
            {
                if (CRMVersion == VersionEnum.Crm4)
                {
                    _optionSetValues = GetOptionSetValues_Crm4();
                }
                else
                {
                    _optionSetValues = _connectionManagerHelper2011.GetEntityTypeCodes();
                }
            }

            return Convert.ToString(_optionSetValues[status]);
        }

        /// <summary>
        /// Null passes through, and numeric text is returned as an int, so "3" gives 3 without any
        /// metadata call. Any other value is treated as an option label, such as "Active", and
        /// translated to its number through the attribute's cached option set. An unknown label
        /// throws.
        /// </summary>
        internal object GetOptionSetName_Crm2011(string entityName, string attributeName, object value)
        {
            if (value == null)
            {
                return value;
            }

            int nValue = 0;
            if (int.TryParse(value.ToString(), out nValue))
            {
                value = nValue;
                return value;
            }

            Dictionary<string, int> attributes = _GetOptionSetByAttributes(entityName, attributeName);
            if (attributes.ContainsKey(value.ToString()))
            {
                return attributes[value.ToString()];
            }
            throw new Exception(string.Format("Attribute '{0}' not found in '{1}' of '{2}'.", value.ToString(), attributeName, entityName));
        }

        /// <summary>
        /// Results are cached per entity under the attribute name, including empty maps, so each
        /// attribute is requested from the server at most once per metadata lifetime. The entity
        /// must already be present in _GetEntityMetadata, otherwise the indexer throws.
        /// </summary>
        private Dictionary<string, int> _GetOptionSetByAttributes(string entity, string attribute)
        {
            Dictionary<string, int> dOptionsCombined = null;
            DynamicsEntityMetadata dynamicsEntityMetadata = _GetEntityMetadata()[entity];
            if (dynamicsEntityMetadata.dCombinedEntityMetadata.ContainsKey(attribute))
            {
                dOptionsCombined = dynamicsEntityMetadata.dCombinedEntityMetadata[attribute];
            }
            else
            {
                dOptionsCombined = new Dictionary<string, int>();
                if (CRMVersion == VersionEnum.Crm4)
                {
                    MetadataService.RetrieveAttributeRequest retrieveAttributeRequest = new MetadataService.RetrieveAttributeRequest();
                    retrieveAttributeRequest.EntityLogicalName = entity;
                    retrieveAttributeRequest.LogicalName = attribute;
                    MetadataService.RetrieveAttributeResponse retrieveAttributeResponse = (MetadataService.RetrieveAttributeResponse)_metadataProxy.Execute(retrieveAttributeRequest);
                    // The cast assumes a state attribute. Any other attribute type throws
                    // InvalidCastException. Each option's InvariantName becomes a key mapped to
                    // its numeric value.
                    var picklistResponse = (MetadataService.StateAttributeMetadata)retrieveAttributeResponse.AttributeMetadata;
                    foreach (MetadataService.StateOption state in picklistResponse.Options)
                    {
                        dOptionsCombined[state.InvariantName] = state.Value.Value;
                    }
                }
                else
                {
                    dOptionsCombined = _connectionManagerHelper2011.GetOptionSetValues(entity, attribute);
                }

                dynamicsEntityMetadata.dCombinedEntityMetadata[attribute] = dOptionsCombined;
            }
            return dOptionsCombined;
        }

        /// <summary>
        /// Lists saved queries whose querytype equals the argument, sorted by name. The FetchXML is
        /// built by plain string formatting, so queryType must not contain quotes. An empty fetch
        /// result gives an empty array.
        /// </summary>
        private DynamicsView[] getViews(string queryType)
        {
            string fetchXmlQuery = string.Format("<fetch> <entity name='savedquery'> <attribute name='returnedtypecode' /> <attribute name='name' /> "
             + "<attribute name='savedqueryid' /> <filter type='and'> <condition attribute='querytype' operator='eq' value='{0}' /> </filter> "
             + "<order attribute='name' /> </entity> </fetch>", queryType);

            string strResult = this.ExecuteFetch(fetchXmlQuery);
            List<DynamicsView> viewList = new List<DynamicsView>();
            // XmlResolver is set to null so that loading the response never resolves external
            // entities or DTDs.
            XmlDocument saveQueryDoc = new XmlDocument { XmlResolver = null };

            if (!String.IsNullOrEmpty(strResult))
            {
                saveQueryDoc.LoadXml(strResult);
                XmlNodeList nodeList = saveQueryDoc.SelectNodes("//result");

                if (nodeList == null)
                {
                    return new DynamicsView[0];
                }

                foreach (XmlNode xmlNode in nodeList)
                {
                    // A result row becomes a view only if it has all three child elements. Rows
                    // missing any of them are skipped silently.
                    if (xmlNode.SelectSingleNode("name") != null)
                    {
                        if (xmlNode.SelectSingleNode(string.Format("returnedtypecode")) != null)
                        {
                            if (xmlNode.SelectSingleNode("savedqueryid") != null)
                            {
                                viewList.Add(new DynamicsView(xmlNode.SelectSingleNode(
                                    string.Format("returnedtypecode")).InnerText, xmlNode.SelectSingleNode("name").InnerText,
                                    xmlNode.SelectSingleNode("savedqueryid").InnerText));
                            }
                        }
                    }
                }
            }
            return viewList.ToArray();
        }

        /// <summary>
        /// System views are those whose querytype is "0" in the fetch filter.
        /// </summary>
        public DynamicsView[] GetSystemViews()
        {
            return getViews("0");
        }

        /// <summary>
        /// Personal views are those whose querytype is "1" in the fetch filter.
        /// </summary>
        public DynamicsView[] GetPersonalViews()
        {
            return getViews("1");
        }

        /// <summary>
        /// On Crm4, privilege is cast to MetadataService.PrivilegeType. An entity is listed when
        /// the type is None, when the entity is importable, when it has a privilege of that type,
        /// or when it appears in GenericAttributeEntities. Other versions hand the integer to the
        /// helper.
        /// </summary>
        public string[] GetEntityList(int privilege)
        {
            ArrayList entityNames = new ArrayList();

            if (!IsConnected())
            {
                throw new Exception("Not connected to Dynamics server!");
            }

            var entityMetadata = _GetEntityMetadata();
            if (CRMVersion == VersionEnum.Crm4)
            {
                MetadataService.PrivilegeType privilegeType = (MetadataService.PrivilegeType)privilege;
                foreach (DynamicsEntityMetadata dynamicsEntityMetadata in entityMetadata.Values)
                {
                    MetadataService.EntityMetadata entityMetaData = (MetadataService.EntityMetadata)dynamicsEntityMetadata.entityMetadata;

                    // IsImportable and the privilege types are nullable wrapper objects, so .Value
                    // reads the wrapped bool or enum.
                    if (privilegeType == MetadataService.PrivilegeType.None ||
                        (entityMetaData.IsImportable.Value) ||
                        (_HavePrivilege(entityMetaData.Privileges, privilegeType)) ||
                        (_HaveGenericAttribute(dynamicsEntityMetadata.Name)))
                    {
                        entityNames.Add(dynamicsEntityMetadata.Name);
                    }
                }
            }
            else
            {
                entityNames = _connectionManagerHelper2011.GetEntityNames(privilege);
            }

            return (string[])entityNames.ToArray(typeof(string));
        }

        internal bool _HaveGenericAttribute(string entityName)
        {
            // This is a case-insensitive membership test, so "LIST" and "list" are treated alike.
            return Array.Exists(GenericAttributeEntities, delegate (string item)
            { return item.Equals(entityName, StringComparison.OrdinalIgnoreCase); });
        }

        private bool _HavePrivilege(MetadataService.SecurityPrivilegeMetadata[] privileges, MetadataService.PrivilegeType privilegeType)
        {
            // Returns true if any entry in the entity's privilege array has the requested type.
            return Array.Exists(privileges, delegate (MetadataService.SecurityPrivilegeMetadata item)
            { return item.PrivilegeType.Value == privilegeType; });
        }

        /// <summary>
        /// Loaded once and reused until Close clears it. On Crm4, one request returns every entity
        /// with its privileges and relationships, and the results are keyed by LogicalName with a
        /// later duplicate overwriting an earlier one.
        /// </summary>
        internal Dictionary<string, DynamicsEntityMetadata> _GetEntityMetadata()
        {
            if (_entityMetadata == null)
            {
                Dictionary<string, DynamicsEntityMetadata> dEntityMetadata = new Dictionary<string, DynamicsEntityMetadata>();
                if (CRMVersion == VersionEnum.Crm4)
                {
                    MetadataService.RetrieveAllEntitiesRequest entityX = new MetadataService.RetrieveAllEntitiesRequest();
                    entityX.MetadataItems = MetadataService.MetadataItems.IncludePrivileges | MetadataService.MetadataItems.IncludeRelationships;

                    var metadataResponse = (MetadataService.RetrieveAllEntitiesResponse)_metadataProxy.Execute(entityX);
                    foreach (MetadataService.EntityMetadata e in metadataResponse.CrmMetadata)
                    {
                        DynamicsEntityMetadata metadata = new DynamicsEntityMetadata();
                        metadata.entityMetadata = e;
                        metadata.Name = e.LogicalName;
                        metadata.PrimaryKey = e.PrimaryKey;
                        dEntityMetadata[metadata.Name] = metadata;
                    }
                }
                else
                {
                    dEntityMetadata = _connectionManagerHelper2011.RetrieveEntityMetadata();
                }
                // The cache is assigned only after the whole dictionary is built, so a failed
                // request leaves it null and the next call tries again.
                _entityMetadata = dEntityMetadata;
            }

            return _entityMetadata;
        }

        /// <summary>
        /// Runs on the outgoing dynamic entity before create or update. Customer, lookup and owner
        /// values get their target type set to an entity name read from a companion type property.
        /// Entity-name references that hold a numeric code are replaced by the entity name.
        /// </summary>
        private void FixTargetForActivityParty(CrmService.DynamicEntity entity)
        {
            foreach (CrmService.Property p in entity.Properties)
            {
                // Fix targets for custor, lookup, owner, and entityNameReference
                CrmService.CustomerProperty tmpCustomer = p as CrmService.CustomerProperty;
                CrmService.LookupProperty tmpLookup = p as CrmService.LookupProperty;
                CrmService.OwnerProperty tmpOwner = p as CrmService.OwnerProperty;
                CrmService.EntityNameReferenceProperty tmpEnr = p as CrmService.EntityNameReferenceProperty;

                if (tmpCustomer != null)
                {
                    tmpCustomer.Value.type = GetTypeField(entity, tmpCustomer.Name, tmpCustomer.Value.type);
                }
                else if (tmpLookup != null)
                {
                    tmpLookup.Value.type = GetTypeField(entity, tmpLookup.Name, tmpLookup.Value.type);
                }
                else if (tmpOwner != null)
                {
                    tmpOwner.Value.type = GetTypeField(entity, tmpOwner.Name, tmpOwner.Value.type);
                }
                else if (tmpEnr != null)
                {
                    // Only numeric text is converted, so "2" becomes the name mapped to type code
                    // 2, while text that is already a name stays as it is.
                    int nStatus = -1;
                    if (int.TryParse(tmpEnr.Value.Value, out nStatus))
                    {
                        tmpEnr.Value.Value = GetOptionSetValues_Crm2011(nStatus);
                    }
                }
            }
        }

        /// <summary>
        /// Derives companion property names. "parentcustomeridname" gives
        /// "parentcustomeridnametype", "utcconversiontimezonecode" gives
        /// "timezoneruleversionnumber", "ownershipid" gives "owningteam", and names like
        /// "customeridtype" come back unchanged.
        /// </summary>
        public static string FixAttributeName(string name)
        {
            string retName = name;

            if (retName.EndsWith("name"))
            {
                return retName + "type";
            }
            else if (retName.Equals("utcconversiontimezonecode"))
            {
                return "timezoneruleversionnumber";
            }
            else if (retName.Equals("ownershipid"))
            {
                return "owningteam";
            }
            else if (retName.Equals("owneridname"))
            {
                retName = "ownerid";
            }

            return retName;
        }

        /// <summary>
        /// Tracing "customerid": it first looks for "customeridtype", which FixAttributeName leaves
        /// unchanged, then for "customeridname" turned into "customeridnametype". If neither
        /// property exists, the current target type is returned unchanged.
        /// </summary>
        private string GetTypeField(CrmService.DynamicEntity entity, string propertyName, string value)
        {
            string typeFieldName = FixAttributeName(propertyName + "type");
            object p = _GetProperty(entity.Properties, typeFieldName);
            if (p == null)
            {
                typeFieldName = FixAttributeName(propertyName + "name");
                p = _GetProperty(entity.Properties, typeFieldName);
            }

            if (p == null)
            {
                return value;
            }

            // The type code comes from a number or picklist property. An entity-name reference
            // holding non-numeric text is returned directly as the name. Any other property type
            // throws.
            int nType = -1;
            if (p is CrmService.CrmNumberProperty)
            {
                CrmService.CrmNumberProperty numberProperty = (CrmService.CrmNumberProperty)p;
                nType = numberProperty.Value.Value;
            }
            else if (p is CrmService.PicklistProperty)
            {
                CrmService.PicklistProperty picklistProperty = (CrmService.PicklistProperty)p;
                nType = picklistProperty.Value.Value;
            }
            else if (p is CrmService.EntityNameReferenceProperty)
            {
                CrmService.EntityNameReferenceProperty entityNameRefernce = (CrmService.EntityNameReferenceProperty)p;
                if (!int.TryParse(entityNameRefernce.Value.Value, out nType))
                {
                    return entityNameRefernce.Value.Value;
                }
            }
            else
            {
                throw new Exception("Type not supported. Can't get type value for target." + p.ToString());
            }

            // The numeric code is translated to an entity logical name through the type-code
            // cache. A code that is not in the cache throws KeyNotFoundException.
            return GetOptionSetValues_Crm2011(nType);
        }

        private CrmService.Property _GetProperty(CrmService.Property[] properties, string fieldName)
        {
            // Returns the first property whose name matches ignoring case, or null if none does.
            return Array.Find(properties, delegate (CrmService.Property item) { return item.Name.Equals(fieldName, StringComparison.OrdinalIgnoreCase); });
        }

        /// <summary>
        /// Despite its name, the first parameter receives an entry of UpdatableAttributes. Each
        /// recognized name maps to one request builder, comparisons are exact and case-sensitive,
        /// and null means no follow-up request.
        /// </summary>
        private CrmService.Request _CreateRequest2011(string entityName, IDynamicsEntity entity, Guid entityId)
        {
            if (entityName == "<unreadable:51800>")
            {
                return _AddStateRequest2011(entity, entityId);
            }

            if (entityName == "parentcustomeridname")
            {
                return _AddContactParentSystemUserRequest2011(entity, entityId);
            }

            if (entityName == "parentsystemuser")
            {
                return _AddUserParentTermRequest2011(entity, entityId);
            }

            if (entityName == "parentbusiness")
            {
                return _AddSystemBusinessTermRequest2011(entity, entityId);
            }

            if (entityName == "parentbusinessunit")
            {
                return _AddBusinessParentTermRequest2011(entity, entityId);
            }

            return null;
        }

        /// <summary>
        /// Returns null when the entity has no parent value. Otherwise the value's text must be a
        /// Guid, or the Guid constructor throws FormatException.
        /// </summary>
        CrmService.Request _AddBusinessParentTermRequest2011(IDynamicsEntity entity, Guid entityId)
        {
            object objParent = entity.GetEntityPropertyValue("parentbusinessunit");
            if (objParent == null)
            {
                return null;
            }

            return new CrmService.SetParentBusinessUnitRequest()
            {
                BusinessUnitId = entityId,
                ParentId = new Guid(objParent.ToString())
            };
        }

        /// <summary>
        /// The principal to reassign to is the user itself (the same entityId). The business value
        /// must be text that parses as a Guid.
        /// </summary>
        CrmService.Request _AddSystemBusinessTermRequest2011(IDynamicsEntity entity, Guid entityId)
        {
            object objBusinessId = entity.GetEntityPropertyValue("parentbusiness");
            if (objBusinessId == null)
            {
                return null;
            }

            CrmService.SetBusinessSystemUserRequest request = new CrmService.SetBusinessSystemUserRequest();
            request.UserId = entityId;
            request.BusinessId = new Guid(objBusinessId.ToString());
            request.ReassignPrincipal = new CrmService.SecurityPrincipal();
            request.ReassignPrincipal.PrincipalId = entityId;
            request.ReassignPrincipal.Type = CrmService.SecurityPrincipalType.User;

            return request;
        }

        /// <summary>
        /// Returns null when there is no parent user value, so the update runs no parent change.
        /// </summary>
        CrmService.Request _AddUserParentTermRequest2011(IDynamicsEntity entity, Guid entityId)
        {
            object objParent = entity.GetEntityPropertyValue("parentsystemuser");
            if (objParent == null)
            {
                return null;
            }

            return new CrmService.SetParentSystemUserRequest()
            {
                UserId = entityId,
                ParentId = new Guid(objParent.ToString())
            };
        }

        /// <summary>
        /// Assigns the record to a new owner. A missing owner type defaults to 8, and only a value
        /// of exactly 8 selects User, so a type of "9" gives Convert.ToInt32 9 and selects Team.
        /// Non-numeric type text throws FormatException.
        /// </summary>
        CrmService.Request _AddContactParentSystemUserRequest2011(IDynamicsEntity entity, Guid entityId)
        {
            object objOwner = entity.GetEntityPropertyValue("parentcustomeridname");
            if (objOwner == null)
            {
                return null;
            }

            object objOwnerType = entity.GetEntityPropertyValue("parentcustomeridtype");
            if (objOwnerType == null)
            {
                objOwnerType = 8;
            }

            CrmService.SecurityPrincipal securityPrincipal = new CrmService.SecurityPrincipal()
            {
                Type = (Convert.ToInt32(objOwnerType) == 8) ? CrmService.SecurityPrincipalType.User : CrmService.SecurityPrincipalType.Team,
                PrincipalId = new Guid(objOwner.ToString())
            };

            CrmService.TargetOwnedDynamic target = new CrmService.TargetOwnedDynamic() { EntityName = entity.Name, EntityId = entityId };
            CrmService.AssignRequest assignRequest = new CrmService.AssignRequest() { Assignee = securityPrincipal, Target = target };

            return assignRequest;
        }

        /// <summary>
        /// The stored state value is passed through _ConvertValueToFriendlyName, so "1" becomes the
        /// option's invariant name. An empty result means no state change. A missing status becomes
        /// -1.
        /// </summary>
        CrmService.Request _AddStateRequest2011(IDynamicsEntity entity, Guid entityId)
        {
            string state = _ConvertValueToFriendlyName(entity.Name, Convert.ToString(entity.GetEntityPropertyValue("<unreadable:51800>")));
            if (string.IsNullOrEmpty(state))
            {
                return null;
            }

            object status = entity.GetEntityPropertyValue("<unreadable:51819>");
            if (status == null)
            {
                status = -1;
            }

            // Two entity names get their own state requests. Enum.Parse needs the state text to
            // name a member of the target enum exactly, otherwise it throws ArgumentException.
            if (entity.Name.Equals("<unreadable:54697>", StringComparison.OrdinalIgnoreCase))
            {
                return _CreateOpportunityStateRequest(entityId,
                    (CrmService.OpportunityState)Enum.Parse(typeof(CrmService.OpportunityState), state), Convert.ToInt32(status));
            }

            if (entity.Name.Equals("<unreadable:54720>", StringComparison.OrdinalIgnoreCase))
            {
                return _CreateSalesOrderStateRequest(entityId,
                    (CrmService.SalesOrderState)Enum.Parse(typeof(CrmService.SalesOrderState), state), Convert.ToInt32(status));
            }

            // Every other entity gets a generic state change addressed by a moniker of entity name
            // plus id.
            CrmService.SetStateDynamicEntityRequest request = new CrmService.SetStateDynamicEntityRequest() { Entity = new CrmService.Moniker() };
            request.Entity.Name = entity.Name;
            request.Entity.Id = entityId;
            request.State = state;
            request.Status = Convert.ToInt32(status);
            return request;
        }

        /// <summary>
        /// The close record is built up front but used only by Canceled and Fulfilled. Invoiced
        /// turns into a conversion request that returns two columns, and any other state yields
        /// null, so no request is sent.
        /// </summary>
        private CrmService.Request _CreateSalesOrderStateRequest(Guid entityId, CrmService.SalesOrderState state, int status)
        {
            CrmService.orderclose orderClose = new CrmService.orderclose() { salesorderid = new CrmService.Lookup() };
            orderClose.salesorderid.type = CrmService.EntityName.salesorder.ToString();
            orderClose.salesorderid.Value = entityId;

            switch (state)
            {
                case CrmService.SalesOrderState.Active:
                case CrmService.SalesOrderState.Submitted:
                    return new CrmService.SetStateSalesOrderRequest() { EntityId = entityId, SalesOrderState = state, SalesOrderStatus = status };
                case CrmService.SalesOrderState.Canceled:
                    return new CrmService.CancelSalesOrderRequest() { OrderClose = orderClose, Status = status };
                case CrmService.SalesOrderState.Fulfilled:
                    return new CrmService.FulfillSalesOrderRequest() { OrderClose = orderClose, Status = status };
                case CrmService.SalesOrderState.Invoiced:
                    CrmService.ConvertSalesOrderToInvoiceRequest invoiceRequest = new CrmService.ConvertSalesOrderToInvoiceRequest() { SalesOrderId = entityId };
                    CrmService.ColumnSet columnSet = new CrmService.ColumnSet();
                    columnSet.Attributes = new string[] { "<unreadable:54741>", "<unreadable:54760>" };
                    invoiceRequest.ColumnSet = columnSet;
                    return invoiceRequest;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Open uses a plain state change, while Won and Lost send an opportunity close record.
        /// Every other state throws instead of returning null.
        /// </summary>
        private CrmService.Request _CreateOpportunityStateRequest(Guid entityId, CrmService.OpportunityState state, int status)
        {
            CrmService.opportunityclose opportunityClose = new CrmService.opportunityclose() { opportunityid = new CrmService.Lookup() };
            opportunityClose.opportunityid.type = CrmService.EntityName.opportunity.ToString();
            opportunityClose.opportunityid.Value = entityId;

            switch (state)
            {
                case CrmService.OpportunityState.Open:
                    return new CrmService.SetStateOpportunityRequest() { EntityId = entityId, OpportunityState = CrmService.OpportunityState.Open, OpportunityStatus = status };
                case CrmService.OpportunityState.Won:
                    return new CrmService.WinOpportunityRequest() { OpportunityClose = opportunityClose, Status = status };
                case CrmService.OpportunityState.Lost:
                    return new CrmService.LoseOpportunityRequest() { OpportunityClose = opportunityClose, Status = status };
                default:
                    throw new Exception("<unreadable:54783>");
            }
        }

        /// <summary>
        /// A primary-key value on the entity means update, otherwise create. Both paths go through
        /// the public CreateEntityRecord and UpdateEntityRecord, which check the connection again.
        /// </summary>
        private Guid _InternalUpsertEntityRecord(IDynamicsEntity entity, bool detectDuplicateRecords)
        {
            Guid guid = Guid.Empty;
            bool isNew = true;
            if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
            {
                isNew = false;
            }

            if (isNew)
            {
                try
                {
                    guid = new Guid(CreateEntityRecord(entity, detectDuplicateRecords, entity.PrimaryKey));
                }
                catch (Exception ex)
                {
                    if (detectDuplicateRecords)
                    {
                        // CrmServiceSupreme puts the SOAP fault detail XML into the exception
                        // message, so the duplicate test is a substring search on that text. Any
                        // other failure, or any failure when detection is off, is rethrown.
                        if (!ex.Message.Contains("<unreadable:54840>"))
                        {
                            throw;
                        }

                        CrmService.BusinessEntity duplicate = _GetDuplicateRecords2011(entity);
                        DynamicsEntityMetadata metadata = _GetEntityMetadata()[entity.Name];
                        // The duplicate's primary-key property is read by reflection, using the
                        // name from metadata. It must return a CrmService.Key, otherwise the cast
                        // throws.
                        CrmService.Key key = (CrmService.Key)duplicate.GetType().InvokeMember(metadata.PrimaryKey,
                            BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.GetProperty,
                            null, duplicate, new object[0]);
                        // The clone is given the duplicate's key as a new property (type code 13),
                        // so the following update targets the existing record while the caller's
                        // entity stays unchanged.
                        IDynamicsEntity duplicateEntity = entity.Clone();
                        int index = duplicateEntity.AddEntityProperty(metadata.PrimaryKey, 13, string.Empty);
                        duplicateEntity.SetEntityPropertyValue(index, key.Value);
                        return new Guid(UpdateEntityRecord(duplicateEntity, detectDuplicateRecords));
                    }

                    throw;
                }
            }
            else
            {
                guid = new Guid(UpdateEntityRecord(entity, detectDuplicateRecords));
            }

            return guid;
        }

        /// <summary>
        /// Needs the entity's primary-key value, because it sets both the update target and the
        /// returned id. Field changes are sent first, then one follow-up request for each
        /// UpdatableAttributes entry that has a value.
        /// </summary>
        private Guid _InternalUpdateEntityRecord(IDynamicsEntity entity, bool detectDuplicate)
        {
            DynamicsEntityMetadata metadata = _GetEntityMetadata()[entity.Name];
            object id = entity.GetEntityPropertyValue(metadata.PrimaryKey);
            if (id == null)
            {
                throw new Exception(string.Format("<unreadable:54867>", metadata.PrimaryKey));
            }

            Guid guid = new Guid(id.ToString());
            CrmService.DynamicEntity e = (CrmService.DynamicEntity)entity.CreateEntityWithProperties(string.Empty);
            FixTargetForActivityParty(e);

            // The dynamic entity includes the key, so more than one property means at least one
            // real field. An entity carrying only its key skips the update request but still runs
            // the follow-up requests.
            if (e.Properties.Length > 1)
            {
                CrmService.TargetUpdateDynamic tud = new CrmService.TargetUpdateDynamic();
                tud.Entity = e;

                CrmService.UpdateRequest updateRequest = new CrmService.UpdateRequest();
                updateRequest.Target = tud;

                // With duplicate detection on, the update is sent with CreateDuplicates set to
                // false and PersistInSync set to true.
                if (detectDuplicate)
                {
                    CrmService.CreateDuplicatesOptionalParameter dupCreate = new CrmService.CreateDuplicatesOptionalParameter();
                    dupCreate.Value = false;

                    CrmService.PersistInSyncOptionalParameter persistInSync = new CrmService.PersistInSyncOptionalParameter();
                    persistInSync.Value = true;

                    updateRequest.OptionalParameters = new CrmService.OptionalParameter[] { dupCreate, persistInSync };
                }

                _serviceProxy.Execute(updateRequest);
            }

            // Follow-ups run in array order, one request per round trip. A failure in one of them
            // leaves the earlier changes saved.
            foreach (string attribute in UpdatableAttributes)
            {
                CrmService.Request sr = _CreateRequest2011(attribute, entity, guid);
                if (sr != null)
                {
                    _serviceProxy.Execute(sr);
                }
            }

            return guid;
        }

        /// <summary>
        /// Names are compared exactly. true tells the caller the removal request was sent, so no
        /// ordinary delete follows.
        /// </summary>
        private bool _DeleteRelationshipRecord(IDynamicsEntity entity)
        {
            if (entity.Name == "<unreadable:55168>")
            {
                _RemoveItemCampaignActivity(entity);
                return true;
            }

            if (entity.Name == "<unreadable:55209>")
            {
                _RemoveItemCampaign(entity);
                return true;
            }

            if (entity.Name == "<unreadable:55234>")
            {
                _RemoveMemberList(entity);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Both ids are required. A missing one throws an exception whose message names the field,
        /// and each value must parse as a Guid.
        /// </summary>
        private void _RemoveItemCampaignActivity(IDynamicsEntity entity)
        {
            CrmService.RemoveItemCampaignActivityRequest request = new CrmService.RemoveItemCampaignActivityRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55255>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55255>"));
            }

            request.CampaignActivityId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55351>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55351>"));
            }

            request.ItemId = new Guid(value.ToString());
            ((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
        }

        /// <summary>
        /// Same pattern as the campaign-activity removal: two required ids, then one request
        /// through the wrapped Execute.
        /// </summary>
        private void _RemoveItemCampaign(IDynamicsEntity entity)
        {
            CrmService.RemoveItemCampaignRequest request = new CrmService.RemoveItemCampaignRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55396>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55396>"));
            }

            request.CampaignId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55417>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55417>"));
            }

            request.EntityId = new Guid(value.ToString());
            ((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
        }

        /// <summary>
        /// Same pattern: a list id and a member id are required, each parsed as a Guid.
        /// </summary>
        private void _RemoveMemberList(IDynamicsEntity entity)
        {
            CrmService.RemoveMemberListRequest request = new CrmService.RemoveMemberListRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55446>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55446>"));
            }

            request.ListId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55459>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55459>"));
            }

            request.EntityId = new Guid(value.ToString());
            ((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request);
        }

        /// <summary>
        /// The primary key is looked up in metadata, so the entity name must exist in
        /// _GetEntityMetadata, and its value must parse as a Guid.
        /// </summary>
        private void _InternalDeleteEntityRecord(IDynamicsEntity entity)
        {
            if (_DeleteRelationshipRecord(entity))
            {
                return;
            }

            DynamicsEntityMetadata metadata = _GetEntityMetadata()[entity.Name];
            object id = entity.GetEntityPropertyValue(metadata.PrimaryKey);
            if (id == null)
            {
                throw new Exception(string.Format("<unreadable:55484>", metadata.PrimaryKey));
            }

            CrmService.TargetDeleteDynamic target = new CrmService.TargetDeleteDynamic() { EntityName = entity.Name, EntityId = new Guid(id.ToString()) };
            CrmService.DeleteRequest deleteRequest = new CrmService.DeleteRequest() { Target = target };
            _serviceProxy.Execute(deleteRequest);
        }

        /// <summary>
        /// The third field may hold an entity name or a numeric type code. A code such as "2" is
        /// first mapped to its entity name. Enum.Parse then needs an exact, case-sensitive
        /// EntityName member and throws ArgumentException otherwise.
        /// </summary>
        private Guid _AddItemCampaign(IDynamicsEntity entity)
        {
            CrmService.AddItemCampaignRequest request = new CrmService.AddItemCampaignRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55396>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55396>"));
            }

            request.CampaignId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55686>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55686>"));
            }

            request.EntityId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55703>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55703>"));
            }

            string entityName = value.ToString();
            int typeCode = -1;
            if (int.TryParse(entityName, out typeCode))
            {
                entityName = GetOptionSetValues_Crm2011(typeCode);
            }

            request.EntityName = (CrmService.EntityName)Enum.Parse(typeof(CrmService.EntityName), entityName);
            // The new item's id is taken from the response and returned to CreateEntityRecord as
            // the created record id.
            return ((CrmService.AddItemCampaignResponse)((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request)).CampaignItemId;
        }

        /// <summary>
        /// Needs a list id and a member id, and returns the id from the add-member response.
        /// </summary>
        private Guid _AddMemberList(IDynamicsEntity entity)
        {
            CrmService.AddMemberListRequest request = new CrmService.AddMemberListRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55446>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55446>"));
            }

            request.ListId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55686>");
            if (value == null)
            {
                throw new Exception(string.Format("<unreadable:55292>", "<unreadable:55686>"));
            }

            request.EntityId = new Guid(value.ToString());
            return ((CrmService.AddMemberListResponse)((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request)).Id;
        }

        /// <summary>
        /// Unlike the other add helpers, a missing field throws a fixed message, not one formatted
        /// with the field name.
        /// </summary>
        private Guid _AddItemCampaignActivity(IDynamicsEntity entity)
        {
            CrmService.AddItemCampaignActivityRequest request = new CrmService.AddItemCampaignActivityRequest();
            object value = entity.GetEntityPropertyValue("<unreadable:55255>");
            if (value == null)
            {
                throw new Exception("<unreadable:55724>");
            }

            request.CampaignActivityId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55809>");
            if (value == null)
            {
                throw new Exception("<unreadable:55822>");
            }

            request.ItemId = new Guid(value.ToString());
            value = entity.GetEntityPropertyValue("<unreadable:55883>");
            if (value == null)
            {
                throw new Exception("<unreadable:55920>");
            }

            string entityName = value.ToString();
            int typeCode = -1;
            if (int.TryParse(entityName, out typeCode))
            {
                entityName = GetOptionSetValues_Crm2011(typeCode);
            }

            request.EntityName = (CrmService.EntityName)Enum.Parse(typeof(CrmService.EntityName), entityName);
            return ((CrmService.AddItemCampaignActivityResponse)((CrmServiceSupreme)GetServiceObject(ServiceTypeEnum.CrmService)).Execute(request)).CampaignActivityItemId;
        }

        /// <summary>
        /// The nullable result separates the two cases: a Guid means the entity was a relationship
        /// entity and was handled here, and null tells the caller to continue with an ordinary
        /// create.
        /// </summary>
        private Guid? _ActivityParty2011(IDynamicsEntity entity)
        {
            if (NonUpdateableEntities.Contains(entity.Name))
            {
                if (entity.Name == "<unreadable:55168>")
                {
                    return _AddItemCampaignActivity(entity);
                }

                if (entity.Name == "<unreadable:55209>")
                {
                    return _AddItemCampaign(entity);
                }

                if (entity.Name == "<unreadable:55234>")
                {
                    return _AddMemberList(entity);
                }
            }

            return null;
        }

        /// <summary>
        /// Relationship entities are diverted first. Otherwise the entity is created without
        /// primaryKeyToIgnore, which lets the server assign the id. If no properties remain,
        /// Guid.Empty is returned without any server call.
        /// </summary>
        private Guid _InternalCreateEntityRecord(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            Guid guid = Guid.Empty;

            Guid? possibleID = _ActivityParty2011(entity);
            if (possibleID != null)
            {
                return (Guid)possibleID;
            }
            CrmService.DynamicEntity e = (CrmService.DynamicEntity)entity.CreateEntityWithProperties(primaryKeyToIgnore);
            FixTargetForActivityParty(e);

            if (e.Properties.Length > 0)
            {
                CrmService.TargetCreateDynamic tcd = new CrmService.TargetCreateDynamic();
                tcd.Entity = e;

                // Create the request object
                CrmService.CreateRequest createRequest = new CrmService.CreateRequest();
                createRequest.Target = tcd;

                if (detectDuplicate)
                {
                    CrmService.CreateDuplicatesOptionalParameter dupCreate = new CrmService.CreateDuplicatesOptionalParameter();
                    dupCreate.Value = false;

                    CrmService.PersistInSyncOptionalParameter ignorableGUID = new CrmService.PersistInSyncOptionalParameter();
                    ignorableGUID.Value = true;

                    createRequest.OptionalParameters = new CrmService.OptionalParameter[] { dupCreate, ignorableGUID };
                }

                // Execute the request.
                guid = ((CrmService.CreateResponse)_serviceProxy.Execute(createRequest)).id;

                // After a create, only the follow-up routed to _AddStateRequest2011 is sent. The
                // owner and parent follow-ups run only on the update path.
                CrmService.Request sr = _CreateRequest2011("<unreadable:51800>", entity, guid);
                if (sr != null)
                {
                    _serviceProxy.Execute(sr);
                }
            }
            return guid;
        }

        /// <summary>
        /// Page size 1 on page 1 limits the result to the first duplicate the server reports. null
        /// means none was found.
        /// </summary>
        private CrmService.BusinessEntity _GetDuplicateRecords2011(IDynamicsEntity entity)
        {
            CrmService.BusinessEntity retValue = null;
            CrmService.RetrieveDuplicatesRequest request = new CrmService.RetrieveDuplicatesRequest();
            request.MatchingEntityName = entity.Name;
            request.BusinessEntity = (CrmService.DynamicEntity)entity.CreateEntityWithProperties(string.Empty);

            CrmService.PagingInfo page = new CrmService.PagingInfo();
            page.Count = 1;
            page.PageNumber = 1;

            request.PagingInfo = page;
            CrmService.RetrieveDuplicatesResponse response = (CrmService.RetrieveDuplicatesResponse)_serviceProxy.Execute(request);

            if (response.DuplicateCollection.BusinessEntities.Length > 0)
            {
                retValue = response.DuplicateCollection.BusinessEntities[0];
            }

            return retValue;
        }

        /// <summary>
        /// On first use for a parent table, every row is fetched and its primary-key Guid is put
        /// into a Hashtable used as a set (the values stay null). Later calls are in-memory lookups
        /// until the metadata cache is cleared, so rows added afterwards are not seen.
        /// </summary>
        internal bool _IsRelationshipAvailable2011orHigher(string parentTable, Guid id)
        {
            DynamicsEntityMetadata metadata = _GetEntityMetadata()[parentTable];
            if (metadata.dCombinedRelationships == null)
            {
                Hashtable hs = new Hashtable();
                Hashtable[] childs = _GetRelationship2011(parentTable);
                Array.ForEach(childs, delegate (Hashtable child)
                {
                    XmlNode keyNode = (XmlNode)child[metadata.PrimaryKey];
                    hs[new Guid(keyNode.InnerText)] = null;
                });
                metadata.dCombinedRelationships = hs;
            }

            return metadata.dCombinedRelationships.Contains(id);
        }

        /// <summary>
        /// Format runs in two stages. With parent table "sample", the first stage gives
        /// count='2000' page='{0}' paging-cookie='{1}' and entity name='sample', because doubled
        /// braces survive as placeholders that _Fetch fills with the page number and cookie.
        /// </summary>
        private Hashtable[] _GetRelationship2011(string parentTable)
        {
            DynamicsEntityMetadata metadata = _GetEntityMetadata()[parentTable];
            if (metadata.dRelationship == null)
            {
                string fetchXML = string.Format(CultureInfo.InvariantCulture,
                    "<fetch mapping='logical' count='{0}' page='{{0}}' returntotalrecordcount='{1}' paging-cookie='{{1}}{2}'><entity name='{3}' /></fetch>",
                    2000, "true", string.Empty, parentTable);

                metadata.dRelationship = _Fetch(fetchXML);
            }

            // The full row set is cached per entity and reused by every caller of this overload.
            return metadata.dRelationship;
        }

        /// <summary>
        /// Fetches fresh rows for each filter and leaves the dRelationship cache of the unfiltered
        /// overload untouched.
        /// </summary>
        private Hashtable[] _GetRelationship2011(string parentTable, string filter)
        {
            DynamicsEntityMetadata metadata = _GetEntityMetadata()[parentTable];
            // The arguments match the unfiltered overload's, with the filter added as a fifth
            // argument. The result is not cached because each filter selects different rows.
            string fetchXML = string.Format("<unreadable:56256>", 2000, "true", string.Empty, parentTable, filter);

            return _Fetch(fetchXML);
        }

        /// <summary>
        /// The attributes named in the query are resolved before the query runs, which needs
        /// metadata calls. On Crm4, activity-party columns are then filled from a second fetch that
        /// re-enters this method through _Fetch.
        /// </summary>
        public string ExecuteFetch(string fetchXML)
        {
            if (!IsConnected())
            {
                throw new Exception("<unreadable:56506>");
            }

            IDynamicsAttribute[] attributes = GetFetchAttributes(fetchXML, true);
            if (CRMVersion == VersionEnum.Crm4)
            {
                return _FillActivityPartyAttributes(_serviceProxy.Fetch(fetchXML), attributes, ActivityPartyAttributeType);
            }

            return _connectionManagerHelper2011.FetchXml(fetchXML, attributes);
        }

        /// <summary>
        /// There is no Crm4 branch. The request always goes to the helper, which pages the changes
        /// (page 1 and 5000 per batch by default) and can continue from dataToken.
        /// </summary>
        public string ExecuteChangeTrackingRequest(string entityName, string[] columns, int pageNumber = 1, int batchSize = 5000, string dataToken = null)
        {
            if (!IsConnected())
            {
                throw new Exception("<unreadable:56506>");
            }

            return _connectionManagerHelper2011.RetrieveChanges(entityName, columns, pageNumber, batchSize, dataToken);
        }

        /// <summary>
        /// When none of the attributes has the given type, the original string is returned without
        /// parsing. Otherwise the result is parsed, the matching parties are fetched once for all
        /// row ids, filled into each row, and the document is serialized again.
        /// </summary>
        internal string _FillActivityPartyAttributes(string fetchResult, IEnumerable<IDynamicsAttribute> attributes, int attributeType)
        {
            if (fetchResult == null)
            {
                throw new ArgumentNullException("<unreadable:56593>");
            }

            if (attributes == null)
            {
                throw new ArgumentNullException("<unreadable:56612>");
            }

            List<IDynamicsAttribute> partyAttributes = attributes.Where(attribute => attribute.DynamicsAttributeType == attributeType).ToList();
            if (!partyAttributes.Any())
            {
                return fetchResult;
            }

            XmlDocument document = new XmlDocument { XmlResolver = null };
            document.LoadXml(fetchResult);
            // Because the filter is built from the activity ids in this result, the party fetch
            // returns only the parties of these rows. An empty filter string is passed on as it
            // is.
            string filter = _BuildActivityIdFilter(document);
            // The parties are read through a relationship fetch limited by the filter passed,
            // so each call gets the rows for its own activity ids.
            Hashtable[] parties = _GetRelationship2011("<unreadable:56643>", filter);
            if (parties == null)
            {
                return fetchResult;
            }

            XmlNodeList results = document.SelectNodes("<unreadable:56670>");
            if (results == null)
            {
                return fetchResult;
            }

            foreach (XmlNode result in results)
            {
                XmlNode activityId = result.SelectSingleNode("<unreadable:56705>");
                if (activityId == null)
                {
                    continue;
                }

                // Every row scans the full party list and matches on the activity id's inner text,
                // so the cost grows with rows times parties.
                List<Hashtable> activityParties = parties.ToList().Where(delegate (Hashtable party)
                {
                    XmlNode partyActivityId = party["<unreadable:56705>"] as XmlNode;
                    if (partyActivityId == null)
                    {
                        return false;
                    }

                    return partyActivityId.InnerText == activityId.InnerText;
                }).ToList();

                partyAttributes.ForEach(attribute => _FillActivityPartyAttribute(document, result, activityParties, attribute));
            }

            return document.InnerXml;
        }

        /// <summary>
        /// Keeps only the parties whose participation code belongs to the attribute's set and joins
        /// their rendered values. When nothing renders, the row is left untouched. Otherwise the
        /// value either overwrites an existing element of that name or is added as a new child.
        /// </summary>
        private void _FillActivityPartyAttribute(XmlDocument document, XmlNode result, List<Hashtable> activityParties, IDynamicsAttribute attribute)
        {
            IEnumerable<int> participationTypes = _GetParticipationTypes(attribute.Name);
            List<Hashtable> matchingParties = activityParties.Where(delegate (Hashtable party)
            {
                XmlNode participationNode = party["<unreadable:64806>"] as XmlNode;
                if (participationNode == null)
                {
                    return false;
                }

                int participationType;
                return int.TryParse(participationNode.InnerText, out participationType) && participationTypes.Contains(participationType);
            }).ToList();

            StringBuilder builder = new StringBuilder();
            matchingParties.ForEach(party => _AppendActivityParty(builder, party));
            if (builder.Length == 0)
            {
                return;
            }

            XmlNode attributeNode = result.SelectSingleNode(attribute.Name);
            if (attributeNode == null)
            {
                XmlElement element = document.CreateElement(attribute.Name);
                element.InnerText = builder.ToString();
                result.AppendChild(element);
                return;
            }

            attributeNode.InnerText = builder.ToString();
        }

        /// <summary>
        /// A party with a reference element contributes entity name, separator and inner text, but
        /// only when the element's type attribute is a numeric code that maps to a non-empty name.
        /// The address element is read only when no reference element exists. Empty values are
        /// skipped, and the separator is written only between entries.
        /// </summary>
        private void _AppendActivityParty(StringBuilder builder, Hashtable party)
        {
            string value = string.Empty;
            XmlElement partyElement = party["<unreadable:64731>"] as XmlElement;
            if (partyElement != null)
            {
                int typeCode;
                if (int.TryParse(partyElement.GetAttribute("type"), out typeCode))
                {
                    string entityName = GetOptionSetValues_Crm2011(typeCode);
                    if (!string.IsNullOrEmpty(entityName))
                    {
                        value = string.Concat(entityName, "<unreadable:369>", partyElement.InnerText);
                    }
                }
            }
            else
            {
                XmlElement addressElement = party["<unreadable:64708>"] as XmlElement;
                if (addressElement != null)
                {
                    value = addressElement.InnerText;
                }
            }

            if (string.IsNullOrEmpty(value))
            {
                return;
            }

            if (builder.Length > 0)
            {
                builder.Append("<unreadable:64705>");
            }

            builder.Append(value);
        }

        /// <summary>
        /// Each non-empty activity id is stripped of two fixed substrings and formatted into a
        /// fragment, and the fragments are wrapped in one filter. A result without ids gives an
        /// empty filter.
        /// </summary>
        private static string _BuildActivityIdFilter(XmlDocument document)
        {
            string filter = string.Empty;
            XmlNodeList nodes = document.SelectNodes("<unreadable:56726>");
            if (nodes != null)
            {
                string values = string.Empty;
                foreach (XmlNode node in nodes)
                {
                    if (!string.IsNullOrEmpty(node.InnerText))
                    {
                        values += string.Format("<unreadable:56785>",
                            node.InnerText.Replace("<unreadable:56910>", string.Empty).Replace("<unreadable:56913>", string.Empty));
                    }
                }

                if (!string.IsNullOrEmpty(values))
                {
                    filter = string.Format("<unreadable:56916>", values);
                }
            }

            return filter;
        }

        /// <summary>
        /// The input is lower-cased and trimmed, so " Name " is looked up as "name". A name counts
        /// if it is a key of the participation table or equals the one extra name that
        /// _GetParticipationTypes expands to all codes.
        /// </summary>
        public bool IsActivityPartyType(string attributeName)
        {
            if (attributeName == null)
            {
                throw new ArgumentNullException("<unreadable:56977>");
            }

            string name = attributeName.ToLower().Trim();
            if (!ActivityPartyParticipationTypes.ContainsKey(name))
            {
                return name == "<unreadable:57004>";
            }

            return true;
        }

        /// <summary>
        /// An exact match gives a single code. The extra name gives all 16 table values, repeats
        /// such as the two 1s included. An unknown name gives an empty list, which means no party
        /// matches.
        /// </summary>
        private static IEnumerable<int> _GetParticipationTypes(string attributeName)
        {
            int participationType;
            if (ActivityPartyParticipationTypes.TryGetValue(attributeName, out participationType))
            {
                return new List<int>() { participationType };
            }

            if (attributeName == "<unreadable:57004>")
            {
                return ActivityPartyParticipationTypes.Values.ToList();
            }

            return new List<int>();
        }

        /// <summary>
        /// Nothing is cached here. On Crm4, every call requests the entity's attributes from the
        /// metadata service again, and GetFetchAttributes calls it once per entity and link-entity
        /// in a query.
        /// </summary>
        public IDynamicsAttribute[] GetEntityAttributes(string entity)
        {
            ArrayList attributes = new ArrayList();
            if (!IsConnected())
            {
                throw new Exception("<unreadable:57025>");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                MetadataService.RetrieveEntityRequest request = new MetadataService.RetrieveEntityRequest()
                {
                    EntityItems = MetadataService.EntityItems.IncludeAttributes,
                    LogicalName = entity
                };
                MetadataService.RetrieveEntityResponse response = (MetadataService.RetrieveEntityResponse)_metadataProxy.Execute(request);
                foreach (MetadataService.AttributeMetadata attribute in response.EntityMetadata.Attributes)
                {
                    attributes.Add(new DynamicsAttribute(attribute));
                }
            }
            else
            {
                attributes = _connectionManagerHelper2011.GetAttributes(entity);
            }

            return (IDynamicsAttribute[])attributes.ToArray(typeof(IDynamicsAttribute));
        }

        /// <summary>
        /// On Crm4 this requests only the entity's core metadata. It does not use the cached
        /// metadata's PrimaryKey.
        /// </summary>
        public string GetEntityPrimaryKey(string entity)
        {
            if (!IsConnected())
            {
                throw new Exception("<unreadable:57134>");
            }

            if (CRMVersion == VersionEnum.Crm4)
            {
                MetadataService.RetrieveEntityRequest request = new MetadataService.RetrieveEntityRequest()
                {
                    EntityItems = MetadataService.EntityItems.EntityOnly,
                    LogicalName = entity
                };
                return ((MetadataService.RetrieveEntityResponse)_metadataProxy.Execute(request)).EntityMetadata.PrimaryKey;
            }

            return _connectionManagerHelper2011.GetPrimaryIdAttribute(entity);
        }

        /// <summary>
        /// When the main entity lists no attribute elements, all of its attributes are returned.
        /// Otherwise only those matching a listed name or its companion suffixes are returned.
        /// Link-entity attributes are added with FetchName set from the link's alias, or from a
        /// fallback attribute when the alias is empty.
        /// </summary>
        public IDynamicsAttribute[] GetFetchAttributes(string fetchXML, bool getLinkEntity = true)
        {
            ArrayList selectedAttributes = new ArrayList();
            if (!IsConnected())
            {
                throw new Exception("<unreadable:57245>");
            }

            XmlDocument document = new XmlDocument { XmlResolver = null };
            document.LoadXml(fetchXML);
            XmlElement entityElement = (XmlElement)document.SelectSingleNode("<unreadable:57358>");
            IDynamicsAttribute[] entityAttributes = GetEntityAttributes(entityElement.GetAttribute("name"));
            XmlNodeList attributeNodes = entityElement.SelectNodes("<unreadable:57383>");
            if (attributeNodes.Count == 0)
            {
                selectedAttributes.AddRange(entityAttributes);
            }
            else
            {
                ArrayList attributeNames = new ArrayList();
                foreach (XmlElement attributeNode in attributeNodes)
                {
                    // Listed names are lower-cased here because _ContainsAttributeName lower-cases
                    // only the metadata side before comparing.
                    attributeNames.Add(attributeNode.GetAttribute("name").ToLower());
                }

                foreach (IDynamicsAttribute attribute in entityAttributes)
                {
                    if (_ContainsAttributeName(attributeNames, attribute.Name))
                    {
                        selectedAttributes.Add(attribute);
                    }
                }
            }

            if (getLinkEntity)
            {
                foreach (XmlElement linkEntity in entityElement.SelectNodes("<unreadable:57402>"))
                {
                    string linkEntityName = linkEntity.GetAttribute("name");
                    string alias = linkEntity.GetAttribute("<unreadable:57425>");
                    if (string.IsNullOrEmpty(alias))
                    {
                        alias = linkEntity.GetAttribute("<unreadable:57436>");
                    }

                    ArrayList linkAttributeNames = new ArrayList();
                    foreach (XmlElement attributeNode in linkEntity.SelectNodes("<unreadable:57383>"))
                    {
                        linkAttributeNames.Add(attributeNode.GetAttribute("name").ToLower());
                    }

                    foreach (IDynamicsAttribute attribute in GetEntityAttributes(linkEntityName))
                    {
                        if (_ContainsAttributeName(linkAttributeNames, attribute.Name))
                        {
                            string fetchName = string.Format("<unreadable:57441>", alias, attribute.Name);
                            attribute.FetchName = fetchName;
                            selectedAttributes.Add(attribute);
                        }
                    }
                }
            }

            return (IDynamicsAttribute[])selectedAttributes.ToArray(typeof(IDynamicsAttribute));
        }

        /// <summary>
        /// A requested name matches itself and four suffixed forms. Requesting "ownerid" also
        /// selects metadata attributes "owneridname" and "owneridtype", so one listed column can
        /// bring in its companion attributes.
        /// </summary>
        private bool _ContainsAttributeName(ArrayList attributeNames, string name)
        {
            name = name.ToLower();
            foreach (string attributeName in attributeNames)
            {
                if (name.Equals(attributeName) ||
                    name.Equals(attributeName + "name") ||
                    name.Equals(attributeName + "<unreadable:57456>") ||
                    name.Equals(attributeName + "<unreadable:57473>") ||
                    name.Equals(attributeName + "type"))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Each child of the root element becomes one row, and each child element of a row is
        /// stored under its element name. The XmlElement itself is stored, not its text, so callers
        /// read InnerText or attributes. A repeated name keeps only the last element.
        /// </summary>
        private ArrayList _ConstructHashTableFromDocument(XmlDocument doc)
        {
            ArrayList rows = new ArrayList();
            XmlNodeList resultNodes = doc.DocumentElement.ChildNodes;
            for (int count = resultNodes.Count, index = 0; index < count; index++)
            {
                Hashtable row = new Hashtable();
                foreach (XmlElement field in resultNodes[index].ChildNodes)
                {
                    row[field.Name] = field;
                }

                rows.Add(row);
            }

            return rows;
        }

        /// <summary>
        /// fetchXML must contain {0} for the page number and {1} for the paging cookie. Page 1 is
        /// sent with an empty cookie, and each further page is requested while the response says
        /// more-records="1". At 2000 rows per page, 4500 rows take pages 1, 2 and 3.
        /// </summary>
        private Hashtable[] _Fetch(string fetchXML)
        {
            ArrayList records = new ArrayList();
            int pageNumber = 1;

            XmlDocument doc = new XmlDocument { XmlResolver = null };
            doc.LoadXml(ExecuteFetch(string.Format(fetchXML, pageNumber, string.Empty)));
            records.AddRange(_ConstructHashTableFromDocument(doc));

            // Get the more records flag - as long as it is true, we need to
            // loop through and get all records; this also allows us to get
            // a count from the arraylist.
            if (doc.DocumentElement.GetAttribute("more-records") == "1")
            {
                // Increment the index
                while (doc.DocumentElement.GetAttribute("more-records") == "1")
                {
                    pageNumber++;
                    // InnerXml of an attribute returns its value with quotes and ampersands still
                    // escaped, so the cookie can be spliced into the template's attribute and keep
                    // the XML well-formed.
                    doc.LoadXml(ExecuteFetch(string.Format(fetchXML, pageNumber,
                        doc.DocumentElement.Attributes["paging-cookie"].InnerXml)));
                    records.AddRange(_ConstructHashTableFromDocument(doc));
                }
            }
            return (Hashtable[])records.ToArray(typeof(Hashtable));
        }

        /// <summary>
        /// Empty input gives empty output. A numeric state value found in the entity's option set
        /// is replaced by its invariant name, and anything else, including a name that is already
        /// in place, comes back unchanged.
        /// </summary>
        internal string _ConvertValueToFriendlyName(string entityName, string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }

            string retValue = value;
            Dictionary<string, string> optionSet = _GetOptionSetByName(entityName);
            if (optionSet.ContainsKey(retValue))
            {
                retValue = Convert.ToString(optionSet[retValue]);
            }

            return retValue;
        }

        /// <summary>
        /// Cached per entity. This is the inverse of _GetOptionSetByAttributes: it maps each state
        /// option's numeric value, as text, to its invariant name, and it always asks the metadata
        /// proxy.
        /// </summary>
        private Dictionary<string, string> _GetOptionSetByName(string entityName)
        {
            DynamicsEntityMetadata metadata = _GetEntityMetadata()[entityName];
            if (metadata.GetOptionSetByName == null)
            {
                Dictionary<string, string> dOptions = new Dictionary<string, string>();
                MetadataService.RetrieveAttributeRequest request = new MetadataService.RetrieveAttributeRequest();
                request.EntityLogicalName = entityName;
                request.LogicalName = "<unreadable:51800>";
                var picklistResponse = (MetadataService.StateAttributeMetadata)((MetadataService.RetrieveAttributeResponse)_metadataProxy.Execute(request)).AttributeMetadata;
                foreach (MetadataService.StateOption state in picklistResponse.Options)
                {
                    dOptions[state.Value.Value.ToString()] = state.InvariantName;
                }
                metadata.GetOptionSetByName = dOptions;
            }

            return metadata.GetOptionSetByName;
        }

        /// <summary>
        /// Has two modes. With a non-empty stored connection string, each property is read by its
        /// key, the current value is used when the key is absent, and the arguments are ignored.
        /// Otherwise each argument overrides its property only when it differs from its sentinel.
        /// </summary>
        private void _ParseConnectionString(
            ServerTypeEnum serverType, string serverHost, string serverUserName, string serverPassword, string organizationName,
            int serverTimeout, bool reuseConnection, bool connectionSharing,
            string proxyHost, int proxyPort, string proxyUser, string proxyPassword)
        {
            //If its in proj format.
            if (!string.IsNullOrEmpty(_ConnectionString))
            {
                ServerType = (ServerTypeEnum)PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:57533>", (int)ServerType);
                ServerHost = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:51687>", ServerHost);
                ServerUser = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:57554>", ServerUser);
                ServerPassword = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:57575>", ServerPassword);
                OrganizationName = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:2677>", OrganizationName);
                // The persister returns a value that Convert turns back into int or bool, so a
                // malformed number or flag in the string throws FormatException.
                ServerTimeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:57604>", ServerTimeout));
                ReuseSameConnection = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(_ConnectionString,
                    "<unreadable:57631>", ReuseSameConnection));
                UseConnectionSharing = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(_ConnectionString,
                    "<unreadable:57670>", UseConnectionSharing));
                ProxyHost = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:38426>", ProxyHost);
                ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:38445>", ProxyPort));
                ProxyUser = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:57711>", ProxyUser);
                ProxyPassword = PropertyPersister.GetValueFromConnectionString(_ConnectionString, "<unreadable:48139>", ProxyPassword);
                return;
            }

            // Sentinel rules in this mode: Premise (0), empty strings, timeout 100 and port 0 keep
            // the current values. reuseConnection true keeps the current value while false forces
            // false, and connectionSharing false keeps the current value while true forces true. A
            // timeout of 30 therefore sets 30, and Premise can never be chosen through the
            // arguments.
            ServerType = serverType == 0 ? ServerType : serverType;
            ServerHost = string.IsNullOrEmpty(serverHost) ? ServerHost : serverHost;
            ServerUser = string.IsNullOrEmpty(serverUserName) ? ServerUser : serverUserName;
            ServerPassword = string.IsNullOrEmpty(serverPassword) ? ServerPassword : serverPassword;
            OrganizationName = string.IsNullOrEmpty(organizationName) ? OrganizationName : organizationName;
            ServerTimeout = serverTimeout == 100 ? ServerTimeout : serverTimeout;
            ReuseSameConnection = reuseConnection ? ReuseSameConnection : reuseConnection;
            UseConnectionSharing = !connectionSharing ? UseConnectionSharing : connectionSharing;
            ProxyHost = string.IsNullOrEmpty(proxyHost) ? ProxyHost : proxyHost;
            ProxyPort = proxyPort == 0 ? ProxyPort : proxyPort;
            ProxyUser = string.IsNullOrEmpty(proxyUser) ? ProxyUser : proxyUser;
            ProxyPassword = string.IsNullOrEmpty(proxyPassword) ? ProxyPassword : proxyPassword;
        }

        /// <summary>
        /// With the default ReuseSameConnection of true, this does nothing. Otherwise the caches
        /// are dropped so the next connection reloads metadata, the helper is closed, and the three
        /// proxies are disposed. The check tests only _serviceProxy because the three are always
        /// created and cleared together.
        /// </summary>
        public void Close()
        {
            if (!ReuseSameConnection)
            {
                _entityMetadata = null;
                _optionSetValues = null;

                if (_connectionManagerHelper2011 != null)
                {
                    _connectionManagerHelper2011.Close();
                    _connectionManagerHelper2011 = null;
                }

                if (_serviceProxy != null)
                {
                    _serviceProxy.Dispose();
                    _serviceProxy = null;
                    _metadataProxy.Dispose();
                    _metadataProxy = null;
                    _discoveryServiceProxy.Dispose();
                    _discoveryServiceProxy = null;
                }
            }
        }

        /// <summary>
        /// A per-entity cache that different methods fill lazily. dRelationship holds all rows from
        /// the unfiltered relationship fetch, dCombinedRelationships holds the set of those rows'
        /// key Guids, GetOptionSetByName holds the state value-to-name map, and
        /// dCombinedEntityMetadata holds option sets by attribute. All of them disappear when
        /// _entityMetadata is cleared.
        /// </summary>
        internal class DynamicsEntityMetadata
        {
            public Hashtable[] dRelationship = null;
            public Hashtable dCombinedRelationships = null;
            /// <summary>
            /// On the Crm4 path this holds a MetadataService.EntityMetadata, which GetEntityList
            /// and GetOptionSetValues_Crm4 cast back.
            /// </summary>
            public object entityMetadata = null;
            public string Name = null;
            public string PrimaryKey = null;
            public Dictionary<string, string> GetOptionSetByName = null;
            /// <summary>
            /// This is the only field created eagerly, so _GetOptionSetByAttributes can test and
            /// add keys without a null check.
            /// </summary>
            public Dictionary<string, Dictionary<string, int>> dCombinedEntityMetadata = new Dictionary<string, Dictionary<string, int>>();
        }

        /// <summary>
        /// The server type enumerator denotes the type of server we are connecting to (affects authentication)
        /// </summary>
        public enum ServerTypeEnum
        {
            Premise = 0,
            Live = 1,
            Hosted = 2,
            /// <summary>
            /// The Crm4 connect switch handles only the first three values. Office365 reaches its
            /// throwing default branch.
            /// </summary>
            [DescriptionAttribute("Office 365")]
            Office365 = 3
        };

        /// <summary>
        /// Represents the different web service types within CRM
        /// </summary>
        public enum ServiceTypeEnum
        {
            /// <summary>
            /// The values start at 1, so an unset ServiceTypeEnum (0) falls into GetServiceObject's
            /// throwing default case on Crm4.
            /// </summary>
            CrmService = 1,
            MetadataService = 2,
            DiscoveryService = 3
        }

        /// <summary>
        /// Version of the API that we are connecting to 
        /// </summary>
        public enum VersionEnum
        {
            /// <summary>
            /// The code compares only against Crm4. Every other value, current or added later,
            /// takes the helper path, and ConnectionString stores the value as its integer.
            /// </summary>
            [DescriptionAttribute("CRM 4.0")]
            Crm4 = 0,
            [DescriptionAttribute("CRM 2011")]
            Crm2011 = 1,
            [DescriptionAttribute("CRM 2013")]
            Crm2013 = 2,
            [DescriptionAttribute("CRM 2015")]
            Crm2015 = 3,
            [DescriptionAttribute("CRM 2016")]
            Crm2016 = 4
        }

        /// <summary>
        /// Hides Execute and Fetch with new so that SOAP faults come out as plain exceptions whose
        /// message is the fault detail XML. Because these members hide and do not override, only
        /// calls made through a CrmServiceSupreme-typed reference get the translation.
        /// </summary>
        class CrmServiceSupreme : CrmService.CrmService
        {
            private void _RethrowSoapException(System.Web.Services.Protocols.SoapException xT)
            {
                // Always throws, so the null or empty return after each catch below is reached
                // only on success.
                throw new Exception(xT.Detail.InnerXml);
            }

            public new CrmService.Response Execute(CrmService.Request request)
            {
                CrmService.Response response = null;
                try
                {
                    response = base.Execute(request);
                }
                catch (System.Web.Services.Protocols.SoapException xT)
                {
                    _RethrowSoapException(xT);
                }

                return response;
            }

            public new string Fetch(string fetchXml)
            {
                string strResult = string.Empty;
                try
                {
                    strResult = base.Fetch(fetchXml);
                }
                catch (System.Web.Services.Protocols.SoapException xT)
                {
                    _RethrowSoapException(xT);
                }

                return strResult;
            }
        }

        /// <summary>
        /// Does the same SOAP-fault translation for metadata requests, and again it applies only
        /// when the call is made through this derived type.
        /// </summary>
        class MetadataServiceSupreme : MetadataService.MetadataService
        {
            private void _RethrowSoapException(System.Web.Services.Protocols.SoapException xT)
            {
                throw new Exception(xT.Detail.InnerXml);
            }

            public new MetadataService.MetadataServiceResponse Execute(MetadataService.MetadataServiceRequest request)
            {
                MetadataService.MetadataServiceResponse response = null;
                try
                {
                    response = base.Execute(request);
                }
                catch (System.Web.Services.Protocols.SoapException xT)
                {
                    _RethrowSoapException(xT);
                }

                return response;
            }
        }
    }
}
#pragma warning restore 1591
