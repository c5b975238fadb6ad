/*
 * Implements an SSIS connection manager for REST APIs that authenticate with OAuth2 access tokens.
 * Most settings travel in the connection string, which InflateObject parses back into properties
 * whenever it is assigned. The API secret and proxy password live in private fields and are saved
 * as separate elements made by PropertyPersister.CreateSensitiveElement, then read back in
 * LoadPropertiesFromXml. AcquireConnection builds a fresh RestOAuth2Connection from copied
 * headers, an optional proxy and the stored token. Unless refreshing is skipped or the token is
 * unexpired, it first calls the refresh endpoint with the refresh headers and URL-encoded
 * placeholders filled in. GetEndpoints reads endpoint definitions from an optional configuration
 * file.
 */
using Newtonsoft.Json;
using GarbeNix.Common.Rest;
using GarbeNix.Common.Wrappers;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Runtime;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Threading.Tasks;
using System.Xml;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager
{
    [DtsConnection(
        ConnectionContact = "GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example",
        ConnectionType = "RestOAuth2ConnectionManagerTF",
        DisplayName = "TF Rest OAuth2 Connection Manager",
        LocalizationType = typeof(RestOAuth2ConnectionManager),
        Description = "Connection manager for Task Factory Components Using OAuth2 Authentication",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.RestOAuth2ConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    ),EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuth2ConnectionManager : RestConnectionManagerBase, IConfigurationEndpoints
    {
        /// <summary>
        /// Connection built by the latest AcquireConnection call; ReleaseConnection clears it.
        /// </summary>
        RestOAuth2Connection _RestOAuth2Connection;
        /// <summary>
        /// Set only in LoadPropertiesFromXml, so it stays null until a load happens, and
        /// AcquireConnection and InflateObject then report nothing through it.
        /// </summary>
        IDTSInfoEvents _InfoEvents;
        /// <summary>
        /// Backing value for the write-only ApiSecret property, read through GetApiSecret and
        /// ParseParam and saved as the ApiSecret child element.
        /// </summary>
        string _ApiSecret = string.Empty;
        /// <summary>
        /// Backing value for the write-only ProxyPassword property, saved under the element name
        /// ProxyProperty.
        /// </summary>
        string _ProxyPassword = string.Empty;


        public RestOAuth2ConnectionManager()   {    }

        #region Properties
        /// <summary>
        /// Parsed with DateTime.TryParse in AcquireConnection; an unparseable value leaves
        /// DateTime.MinValue, so the token counts as expired and is refreshed when a refresh token
        /// and URL are set.
        /// </summary>
        [TaskProperty]
        public String AccessTokenExpirationDate { get; set; } = string.Empty;
        [TaskProperty]
        public String ApiKey { get; set; } = string.Empty;
        /// <summary>
        /// May contain $apiKey$, $apiSecret$ and $refreshToken$, which ParseParam replaces before
        /// the refresh request; RefreshTokenRequestParameters is treated the same way.
        /// </summary>
        [TaskProperty]
        public String RefreshTokenRequestUrl { get; set; } = string.Empty;
        [TaskProperty]
        public String RefreshTokenRequestParameters { get; set; } = string.Empty;
        [TaskProperty]
        public String RefreshToken { get; set; } = string.Empty;
        [TaskProperty]
        public Boolean IsBearerToken { get; set; } = false;
        [TaskProperty]
        public Enums.WebRequestMethod RefreshTokenHttpMethod { get; set; } = Enums.WebRequestMethod.Post;

        /// <summary>
        /// Contains list of headers passed in by user to use as auth headers when refreshing token.
        /// </summary>
        public IList<Header> RefreshTokenHeaders { get; set; } = new List<Header>();

        [TaskProperty]
        public string ConfigurationFilePath { get; set; }

        /// <summary>
        /// There is no getter; the value can be read back only through GetApiSecret.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ApiSecret
        {
            set { _ApiSecret = value; }
        }

        public string GetApiSecret()
        {
            return _ApiSecret;
        }
        #region Advanced Tab

        /// <summary>
        /// Json path to the structure containing the access token in the SSIS Task RestRequestUrl.
        /// </summary>
        [TaskProperty]
        public String AccessTokenJsonPath { get; set; } = string.Empty;
        #endregion
        #endregion
        [TaskProperty]
        public string AccessToken { get; set; } = string.Empty;
        /// <summary>
        /// Appended after the path and the BODY marker when ApiReturnFormat is String, and ignored
        /// for other formats.
        /// </summary>
        [TaskProperty]
        public Int32 AccessTokenRegexGroupIndex { get; set; } = 0;

        #region Proxy Settings
        [TaskProperty]
        public String ProxyHost { get; set; } = string.Empty;
        /// <summary>
        /// Username to use access the proxy server
        /// </summary>
        [TaskProperty]
        public String ProxyUserName { get; set; } = string.Empty;

        /// <summary>
        /// Write-only like ApiSecret; AcquireConnection reads it via GetProxyPassword for the proxy
        /// credentials.
        /// </summary>
        [PasswordPropertyText(true)]
        public String ProxyPassword
        {
            set { _ProxyPassword = value; }
        }

        public string GetProxyPassword()
        {
            return _ProxyPassword;
        }

        /// <summary>
        /// Used only when ProxyHost is non-empty.
        /// </summary>
        [TaskProperty]
        public int ProxyPort { get; set; }

        /// <summary>
        /// The type of authentication to use when performing the request against the proxy server
        /// </summary>
        [TaskProperty]
        public AuthorizationScheme ProxyAuthorizationScheme { get; set; }

        #region Advanced Settings
        /// <summary>
        /// Skip refreshing the token when acquiring a connection from the connection manager
        /// </summary>
        [TaskProperty]
        public Boolean SkipRefreshToken { get; set; } = false;

        #region Load/save related code
        /// <summary>
        /// The element name must equal this class's name, which SavePropertiesToXml writes. Any
        /// failure is reported through FireError instead of being thrown, so properties assigned
        /// before the failure stay in place.
        /// </summary>
        public override void LoadPropertiesFromXml(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                _InfoEvents = infoEvents;

                String mgrName = this.GetType().Name;

                if (node.Name != mgrName)
                {
                    throw new Exception("Unknown connection manager. Expecting: " + mgrName);
                }

                string attribute = node.GetAttribute("ConnectionString", "");

                if (!string.IsNullOrEmpty(attribute))
                {
                    // Assigning ConnectionString runs InflateObject, so every connection-string
                    // property, the secret and proxy password included, is set here; the child
                    // elements read below then overwrite those two.
                    ConnectionString = attribute;
                }

                // A missing attribute yields an empty list rather than keeping the previous
                // headers.
                var headerAttr = node.Attributes.GetNamedItem("Headers");
                if (headerAttr != null)
                {
                    Headers = ListToXmlSerializer.DeserializeListObject<Header>(headerAttr.Value);
                }
                else
                {
                    Headers = new List<Header>();
                }

                var refreshHeaderAttr = node.Attributes.GetNamedItem("RefreshTokenHeaders");
                if (refreshHeaderAttr != null)
                {
                    RefreshTokenHeaders = ListToXmlSerializer.DeserializeListObject<Header>(refreshHeaderAttr.Value);
                }
                else
                {
                    RefreshTokenHeaders = new List<Header>();
                }

                // Child elements are matched by exact name; ProxyProperty carries the proxy
                // password, mirroring SavePropertiesToXml.
                foreach (XmlNode childNode in node.ChildNodes)
                {
                    if (childNode.Name == "ApiSecret")
                    {
                        _ApiSecret = childNode.InnerText;
                    }

                    if (childNode.Name == "ProxyProperty")
                    {
                        _ProxyPassword = childNode.InnerText;
                    }
                }
            }
            catch (Exception exc)
            {
                infoEvents.FireError(0, "RestConnection.LoadPropertiesFromXml", exc.ToString(), "", 0);
            }
        }

        /// <summary>
        /// Writes one element named after the class, with the connection string and both header
        /// lists stored as attributes.
        /// </summary>
        public override void SavePropertiesToXml(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            String mgrName = this.GetType().Name;
            XmlElement connElem = doc.CreateElement(string.Empty, mgrName, string.Empty);
            doc.AppendChild(connElem);

            XmlAttribute connAttr = doc.CreateAttribute("ConnectionString");
            connAttr.Value = ConnectionString;
            connElem.Attributes.Append(connAttr);

            XmlAttribute HeaderNode = doc.CreateAttribute("Headers");
            // These casts require Headers and RefreshTokenHeaders to be List<Header> instances;
            // any other IList implementation makes the cast throw.
            HeaderNode.Value = ListToXmlSerializer.SerializeListObject((List<Header>)Headers);
            connElem.Attributes.Append(HeaderNode);

            XmlAttribute refreshHeaderNode = doc.CreateAttribute("RefreshTokenHeaders");
            refreshHeaderNode.Value = ListToXmlSerializer.SerializeListObject((List<Header>)RefreshTokenHeaders);
            connElem.Attributes.Append(refreshHeaderNode);

            // Empty values are not written, so a later load keeps whatever the connection string
            // supplied for them.
            if (!string.IsNullOrEmpty(_ApiSecret))
            {
                connElem.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "ApiSecret", _ApiSecret));
            }

            if (!string.IsNullOrEmpty(_ProxyPassword))
            {
                connElem.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "ProxyProperty", _ProxyPassword));
            }
        }

        /// <summary>
        /// Drops the cached connection before the base class releases it.
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            _RestOAuth2Connection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// Returns a new connection object on every call. Failures are reported when an event sink
        /// is known and then rethrown to the caller.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            try
            {
                // Headers are copied into new Header objects so changes made through the
                // connection never reach the manager's own list.
                _RestOAuth2Connection = new RestOAuth2Connection
                {
                    Headers = Headers?.Select((h) => new Header(h.Name, h.Value)).ToList() ?? null,
                    ApiReturnFormat = ApiReturnFormat,
                };

                // A proxy is set only when a host is given; credentials are attached even when the
                // user name is empty.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    _RestOAuth2Connection.ProxyAuthenticationScheme = ProxyAuthorizationScheme;

                    var proxy = new WebProxy(ProxyHost, ProxyPort)
                    {
                        Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword())
                    };
                    _RestOAuth2Connection.Proxy = proxy;
                }

                _RestOAuth2Connection.AccessToken = AccessToken;
                // Stays MinValue when the date is empty or unparseable, and the refresh test
                // treats that as expired.
                DateTime expirationDate = DateTime.MinValue;

                if (!string.IsNullOrEmpty(AccessTokenExpirationDate))
                {
                    DateTime.TryParse(AccessTokenExpirationDate, out expirationDate);
                }
                _RestOAuth2Connection.IsBearerToken = IsBearerToken;

                // Returns with the stored AccessToken unchanged and never contacts the refresh
                // endpoint.
                if (SkipRefreshToken)
                {
                    return _RestOAuth2Connection;
                }

                // Refresh runs only when RefreshToken and RefreshTokenRequestUrl are both set and
                // the stored date is empty or not later than UtcNow. Example: with both set and no
                // date, it refreshes; with a date an hour ahead it skips; with an empty
                // RefreshToken it always skips.
                if (!(string.IsNullOrEmpty(RefreshToken) || string.IsNullOrEmpty(RefreshTokenRequestUrl) ||
                    (!string.IsNullOrEmpty(AccessTokenExpirationDate) && expirationDate > DateTime.UtcNow)))
                {
                    try
                    {
                        // The refresh request is sent with the refresh headers; the regular
                        // headers are put back at the end of this block.
                        _RestOAuth2Connection.Headers = RefreshTokenHeaders?.Select(h => new Header(h.Name, h.Value)).ToList() ?? null;

                        string refreshPath = string.Empty;
                        // With no AccessTokenJsonPath the path stays empty. For String format the
                        // path becomes "path;BODY;index", so path access_token with index 1 gives
                        // "access_token;BODY;1"; other formats pass the JSON path unchanged.
                        if (!string.IsNullOrEmpty(AccessTokenJsonPath))
                        {
                            refreshPath = ApiReturnFormat == Enums.ApiReturnFormat.String
                                ? string.Format(CultureInfo.InvariantCulture, "{0};{1};{2}"
                                    , AccessTokenJsonPath
                                    , "BODY"
                                    , AccessTokenRegexGroupIndex)
                        : string.IsNullOrEmpty(AccessTokenJsonPath)
                            ? "/"
                            : AccessTokenJsonPath;
                        }

                        // An empty result keeps the stored AccessToken.
                        String accessToken = _RestOAuth2Connection
                            .GetRefreshAccessToken(
                                ParseParam(RefreshTokenRequestUrl),
                                ParseParam(RefreshTokenRequestParameters), refreshPath, RefreshToken, RefreshTokenHttpMethod);

                        if (!string.IsNullOrEmpty(accessToken))
                        {
                            // The token is also assigned through the OAuth2RestConnection type, so
                            // code reading the property through that type sees the new value.
                            _RestOAuth2Connection.AccessToken = accessToken;
                            ((OAuth2RestConnection)_RestOAuth2Connection).AccessToken = accessToken;
                        }

                        _RestOAuth2Connection.Headers = Headers?.Select(h => new Header(h.Name, h.Value)).ToList() ?? null;
                    }
                    catch (WebException ex)
                    {
                        // Rewraps the error with a message prefix and keeps the original as the
                        // inner exception; the outer handler then reports and rethrows it.
                        throw new WebException(string.Format(CultureInfo.InvariantCulture, "An http error occurred while trying to process: {0}", ex.Message), ex);
                    }
                }

                return _RestOAuth2Connection;
            }
            catch (Exception ex)
            {
                // Reported only if LoadPropertiesFromXml has supplied an event sink; the exception
                // is rethrown either way.
                _InfoEvents?.FireError(0, "RestConnectionManager.AcquireConnection", ex.Message, "", 0);

                throw;
            }
        }

        /// <summary>
        /// Placeholder substitution is case-sensitive, replaces every occurrence and URL-encodes
        /// the values. A null ApiKey, secret or refresh token removes the placeholder instead of
        /// failing.
        /// </summary>
        private string ParseParam(string url)
        {
            // Example: with ApiKey "a b", "key=$apiKey$" becomes "key=a%20b", because
            // Uri.EscapeDataString encodes the space.
            return url
                    .Replace("$apiKey$", ApiKey == null ? null : Uri.EscapeDataString(ApiKey))
                    .Replace("$apiSecret$", GetApiSecret() == null ? null : Uri.EscapeDataString(GetApiSecret()))
                    .Replace("$refreshToken$", RefreshToken == null ? null : Uri.EscapeDataString(RefreshToken));
        }


        #endregion
        #endregion
        #endregion

        #region Connection Properties

        /// <summary>
        /// Reading serializes this object through PropertyPersister; writing stores the string in
        /// the base class and then repopulates the properties from it.
        /// </summary>
        public override string ConnectionString
        {
            get
            {
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                base.ConnectionString = value;
                InflateObject(value);
            }
        }

        /// <summary>
        /// Each missing key falls back to the default given. An exception stops the remaining
        /// assignments, leaving later properties at their previous values, and is reported only as
        /// an information event when an event sink exists.
        /// </summary>
        private void InflateObject(string connStr)
        {
            try
            {
                if (!string.IsNullOrEmpty(connStr))
                {
                    ApiKey = PropertyPersister.GetValueFromConnectionString(connStr, "ApiKey", "");
                    // Goes through the write-only setter into _ApiSecret.
                    ApiSecret = PropertyPersister.GetValueFromConnectionString(connStr, "ApiSecret", "");
                    AccessToken = PropertyPersister.GetValueFromConnectionString(connStr, "AccessToken", "");
                    ProxyHost = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyHost", "");
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPort", ""));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyUserName", "");
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPassword", "");
                    ApiReturnFormat = (Enums.ApiReturnFormat)PropertyPersister.GetValueFromConnectionString(connStr, "ApiReturnFormat", 1);
                    AccessTokenExpirationDate = PropertyPersister.GetValueFromConnectionString(connStr, "AccessTokenExpirationDate", "");
                    // IsBearerToken defaults to true when the key is absent.
                    IsBearerToken = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connStr, "IsBearerToken", "True"));
                    RefreshToken = PropertyPersister.GetValueFromConnectionString(connStr, "RefreshToken", "");
                    RefreshTokenRequestUrl = PropertyPersister.GetValueFromConnectionString(connStr, "RefreshTokenRequestUrl", "");
                    RefreshTokenRequestParameters = PropertyPersister.GetValueFromConnectionString(connStr, "RefreshTokenRequestParameters", "");
                    AccessTokenJsonPath = PropertyPersister.GetValueFromConnectionString(connStr, "AccessTokenJsonPath", "");
                    ProxyAuthorizationScheme = (AuthorizationScheme)PropertyPersister.GetValueFromConnectionString(connStr, "ProxyAuthorizationScheme", 0);
                    RefreshTokenHttpMethod = (Enums.WebRequestMethod)PropertyPersister.GetValueFromConnectionString(connStr, "RefreshTokenHttpMethod", 1);
                    ConfigurationFilePath = PropertyPersister.GetValueFromConnectionString(connStr, "ConfigurationFilePath", "");
                    SkipRefreshToken = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connStr, "SkipRefreshToken", ""));
                    AccessTokenRegexGroupIndex = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connStr, "AccessTokenRegexGroupIndex", 0));
                }
            }
            catch (Exception exc)
            {
                if (_InfoEvents != null)
                {
                    bool bCancel = false;
                    _InfoEvents.FireInformation(0, "OAuthConnnectionManager", exc.ToString(), "", 0, ref bCancel);
                }
            }

        }

        #endregion

        /// <summary>
        /// Returns an empty list when no path is set or the file does not exist; otherwise the
        /// OAuth2 loader parses the file and its EndPoints are returned.
        /// </summary>
        public IList<IRestApiEndPoint> GetEndpoints()
        {
            var endpoints = new List<IRestApiEndPoint>();

            if (string.IsNullOrEmpty(ConfigurationFilePath) || !File.Exists(ConfigurationFilePath))
            {
                return endpoints;
            }
            var loader = RestConnectionConfigurationLoaderFactory.GetLoader(RestConnectionType.OAuth2);
            return loader.LoadConfiguration(ConfigurationFilePath).EndPoints;
        }
    }
}
