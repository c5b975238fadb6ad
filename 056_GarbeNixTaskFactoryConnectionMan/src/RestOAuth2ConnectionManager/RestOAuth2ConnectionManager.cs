/*
 * A connection manager for the Integration Services runtime that holds OAuth2 settings, saves them
 * to package XML and builds a RestOAuth2Connection on request. Settings arrive through the
 * ConnectionString setter, which parses each value. LoadPropertiesFromXml also reads both header
 * lists and the two sensitive values from child elements. AcquireConnection copies headers, proxy
 * and the stored access token onto a new connection. Unless refreshing is skipped, not configured
 * or the token has not yet expired, it then sends the refresh headers, requests a new access token
 * and restores the normal headers. GetEndpoints reads endpoint definitions from an optional
 * configuration file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager
{
    /// <summary>
    /// Registers the class with the runtime under this connection type and names the designer UI
    /// type to load for it.
    /// </summary>
    [DtsConnection(
        ConnectionType = "RestOAuth2ConnectionManagerTF",
        Description = "Connection manager for Task Factory Components Using OAuth2 Authentication",
        DisplayName = "TF Rest OAuth2 Connection Manager",
        LocalizationType = typeof(RestOAuth2ConnectionManager),
        ConnectionContact = @"GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.RestOAuth2ConnectionUI, " +
                     "GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, " +
                     "PublicKeyToken=47acf905d0337c39")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuth2ConnectionManager : RestConnectionManagerBase, IConfigurationEndpoints
    {
        /// <summary>
        /// Set by AcquireConnection and cleared by ReleaseConnection; only the most recently
        /// acquired connection is held.
        /// </summary>
        private RestOAuth2Connection _connection;
        /// <summary>
        /// Captured in LoadPropertiesFromXml so that hydration and acquisition errors can be
        /// reported. It stays null if properties were never loaded from XML.
        /// </summary>
        private IDTSInfoEvents _events = null;
        /// <summary>
        /// Has no public getter. It is read through GetApiSecret and saved as its own sensitive
        /// child element.
        /// </summary>
        private string _apiSecret = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _apiKey = string.Empty;
        private string _accessToken = string.Empty;
        private string _accessTokenExpirationDate = string.Empty;
        private string _proxyUserName = string.Empty;
        private string _proxyHost = string.Empty;
        private int _proxyPort = 0;
        private string _refreshToken = string.Empty;
        private string _refreshTokenUrl = string.Empty;
        private string _refreshTokenParameters = string.Empty;
        private string _accessTokenJsonPath = string.Empty;
        private bool _isBearerToken = false;
        /// <summary>
        /// These element names are also the connection-string keys used in
        /// HydrateObjectWithConnectionString. The proxy password is therefore keyed as
        /// ProxyProperty in both places.
        /// </summary>
        private const string ApiSecretProperty = "ApiSecret";
        private const string ProxyPasswordProperty = "ProxyProperty";
        private GarbeNix.Common.Wrappers.AuthorizationScheme _proxyAuthorizationScheme;
        private string _configurationFilePath;
        /// <summary>
        /// Refresh requests default to POST.
        /// </summary>
        private Enums.WebRequestMethod _httpMethod = Enums.WebRequestMethod.Post;
        /// <summary>
        /// Sent only on the refresh request. Headers is put back on the connection afterwards.
        /// </summary>
        private IList<Header> _refreshTokenHeaders = new List<Header>();

        /// <summary>
        /// Stored as text. AcquireConnection parses it with the current culture, and an unparsable
        /// value becomes DateTime.MinValue, which counts as expired.
        /// </summary>
        [TaskProperty]
        public string AccessTokenExpirationDate
        {
            get { return _accessTokenExpirationDate; }
            set { _accessTokenExpirationDate = value; }
        }

        [TaskProperty]
        public string ApiKey
        {
            get { return _apiKey; }
            set { _apiKey = value; }
        }

        /// <summary>
        /// Its {ApiKey}, {ApiSecret} and {RefreshToken} placeholders are filled before the refresh
        /// request.
        /// </summary>
        [TaskProperty]
        public string RefreshTokenRequestUrl
        {
            get { return _refreshTokenUrl; }
            set { _refreshTokenUrl = value; }
        }

        [TaskProperty]
        public string RefreshTokenRequestParameters
        {
            get { return _refreshTokenParameters; }
            set { _refreshTokenParameters = value; }
        }

        [TaskProperty]
        public string RefreshToken
        {
            get { return _refreshToken; }
            set { _refreshToken = value; }
        }

        [TaskProperty]
        public bool IsBearerToken
        {
            get { return _isBearerToken; }
            set { _isBearerToken = value; }
        }

        [TaskProperty]
        public Enums.WebRequestMethod RefreshTokenHttpMethod
        {
            get { return _httpMethod; }
            set { _httpMethod = value; }
        }
        
        public IList<Header> RefreshTokenHeaders
        {
            get { return _refreshTokenHeaders; }
            set { _refreshTokenHeaders = value; }
        }

        [TaskProperty]
        public string ConfigurationFilePath
        {
            get { return _configurationFilePath; }
            set { _configurationFilePath = value; }
        }

        /// <summary>
        /// Has no getter, so the secret can only be read through GetApiSecret.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ApiSecret
        {
            set { _apiSecret = value; }
        }

        public string GetApiSecret()
        {
            return _apiSecret;
        }

        /// <summary>
        /// Path used to pick the new access token out of the refresh response. When ApiReturnFormat
        /// is String, it is combined with AccessTokenRegexGroupIndex.
        /// </summary>
        [TaskProperty]
        public string AccessTokenJsonPath
        {
            get { return _accessTokenJsonPath; }
            set { _accessTokenJsonPath = value; }
        }

        [TaskProperty]
        public string AccessToken
        {
            get { return _accessToken; }
            set { _accessToken = value; }
        }

        /// <summary>
        /// Only used when ApiReturnFormat is String, where it is appended to AccessTokenJsonPath in
        /// the token lookup format.
        /// </summary>
        [TaskProperty]
        public int AccessTokenRegexGroupIndex { get; set; }

        [TaskProperty]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        [TaskProperty]
        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set { _proxyUserName = value; }
        }

        /// <summary>
        /// Write-only like ApiSecret; GetProxyPassword supplies it when the proxy credentials are
        /// built.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        [TaskProperty]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        [TaskProperty]
        public GarbeNix.Common.Wrappers.AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return _proxyAuthorizationScheme; }
            set { _proxyAuthorizationScheme = value; }
        }

        /// <summary>
        /// When true, AcquireConnection returns the stored access token without trying a refresh.
        /// </summary>
        [TaskProperty]
        public bool SkipRefreshToken { get; set; }

        public override void LoadPropertiesFromXml(System.Xml.XmlElement node, Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents infoEvents)
        {
            try
            {
                _events = infoEvents;

                // Make sure the xml element is a "RestOAuth2ConnectionManager" element
                string validName = this.GetType().Name;
                // Uses the runtime type name, so a subclass expects its own name, which matches
                // what SavePropertiesToXml writes.
                if (node.Name != validName)
                {
                    throw new Exception("Persisted element is not of type " + validName);
                }

                string connectionString = node.GetAttribute("ConnectionString", "");
                if (!string.IsNullOrEmpty(connectionString))
                {
                    // The setter parses all scalar settings. An empty attribute leaves the current
                    // values unchanged.
                    this.ConnectionString = connectionString;
                }

                XmlNode headers = node.Attributes.GetNamedItem("Headers");
                if (headers != null)
                {
                    Headers = ListToXmlSerializer.DeserializeListObject<Header>(headers.Value);
                }
                else
                {
                    // A missing attribute resets the list to empty rather than keeping the
                    // previous headers.
                    Headers = new List<Header>();
                }

                XmlNode refreshTokenHeaders = node.Attributes.GetNamedItem("RefreshTokenHeaders");
                if (refreshTokenHeaders != null)
                {
                    RefreshTokenHeaders = ListToXmlSerializer.DeserializeListObject<Header>(refreshTokenHeaders.Value);
                }
                else
                {
                    RefreshTokenHeaders = new List<Header>();
                }

                // Runs after the connection string is parsed, so secret child elements override
                // secret values taken from it.
                foreach (XmlNode childNode in node.ChildNodes)
                {

                    if (childNode.Name == ApiSecretProperty)
                    {
                        _apiSecret = childNode.InnerText;
                        continue;
                    }
                    if (childNode.Name == ProxyPasswordProperty)
                    {
                        _proxyPassword = childNode.InnerText;
                        continue;
                    }

                }
            }
            catch (Exception ex)
            {
                // The error is reported, not rethrown, so loading ends with whatever values were
                // set before the failure.
                infoEvents.FireError(0, "LoadFromXML", ex.ToString(), "", 0);
            }
        }

        public override void SavePropertiesToXml(System.Xml.XmlDocument doc, Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents infoEvents)
        {
            // Writes one element named after the runtime type, with the connection string and both
            // serialized header lists as attributes, plus a sensitive child element for each
            // non-empty secret.
            string validName = this.GetType().Name;
            XmlElement connection = doc.CreateElement(string.Empty, validName, string.Empty);
            // Appended straight to the document, so doc must not already have a root element.
            doc.AppendChild(connection);
            XmlAttribute connectionString = doc.CreateAttribute("ConnectionString");
            connectionString.Value = this.ConnectionString;
            connection.Attributes.Append(connectionString);

            XmlAttribute headers = doc.CreateAttribute("Headers");
            // The cast requires the list to be a List<Header>; any other IList implementation
            // throws InvalidCastException.
            headers.Value = ListToXmlSerializer.SerializeListObject((List<Header>)Headers);
            connection.Attributes.Append(headers);

            XmlAttribute refreshTokenHeaders = doc.CreateAttribute("RefreshTokenHeaders");
            refreshTokenHeaders.Value = ListToXmlSerializer.SerializeListObject((List<Header>)RefreshTokenHeaders);
            connection.Attributes.Append(refreshTokenHeaders);

            // An empty secret writes no element. On load the field then keeps the value parsed
            // from the connection string.
            if (!string.IsNullOrEmpty(_apiSecret))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ApiSecretProperty, _apiSecret));
            }

            if (!string.IsNullOrEmpty(_proxyPassword))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyPasswordProperty, _proxyPassword));
            }
        }

        public override void ReleaseConnection(object connection)
        {
            // Drops the held connection before the base release runs.
            _connection = null;
            base.ReleaseConnection(connection);
        }

        public override object AcquireConnection(object txn)
        {
            try
            {
                // A new connection is built on every call and replaces any held one.
                _connection = new RestOAuth2Connection();
                ((GarbeNix.Common.Rest.RestConnection)_connection).Headers = Headers?.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList();
                _connection.ApiReturnFormat = ApiReturnFormat;

                // A proxy is set only when a host is given; the credentials come from
                // ProxyUserName and the stored proxy password.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    _connection.ProxyAuthenticationScheme = ProxyAuthorizationScheme;
                    WebProxy proxy = new WebProxy(ProxyHost , ProxyPort) {Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword())};

                    _connection.Proxy = proxy;
                }

                _connection.AccessToken = AccessToken;
                DateTime newDateTime = DateTime.MinValue;
                if (!string.IsNullOrEmpty(AccessTokenExpirationDate))
                {
                    // A parse failure leaves DateTime.MinValue.
                    DateTime.TryParse(AccessTokenExpirationDate, out newDateTime);
                }

                _connection.IsBearerToken = IsBearerToken;

                if (SkipRefreshToken)
                {
                    // Returns before any refresh, with the stored access token as it is.
                    return _connection;
                }

                // Skips the refresh when either refresh setting is empty, or when an expiration
                // date is set and lies after the current UTC time. An empty expiration date never
                // takes this exit, so a configured refresh then runs on every call.
                if (string.IsNullOrEmpty(RefreshToken) 
                    || string.IsNullOrEmpty(RefreshTokenRequestUrl) 
                    || (!string.IsNullOrEmpty(AccessTokenExpirationDate) && newDateTime > DateTime.UtcNow))
                {
                    return _connection;
                }

                // perform the refresh token
                try
                {
                    ((GarbeNix.Common.Rest.RestConnection)_connection).Headers = RefreshTokenHeaders?.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList();
                    // The refresh request now carries RefreshTokenHeaders. The format stays empty
                    // when no token path is configured.
                    string format = string.Empty;

                    if (!string.IsNullOrEmpty(AccessTokenJsonPath))
                    {
                        // The String format packs the path and group index as "path~::~index"; for
                        // example, path "access_token" with index 1 gives "access_token~::~1".
                        // Other formats use the path as it is.
                        format = ApiReturnFormat == Enums.ApiReturnFormat.String ? string.Format(CultureInfo.InvariantCulture, "{0}~::~{1}", AccessTokenJsonPath, AccessTokenRegexGroupIndex) : string.IsNullOrEmpty(AccessTokenJsonPath) ? "access_token" : AccessTokenJsonPath;
                    }
                    
                    // Placeholders are filled in both the URL and the parameters first. A null
                    // parameter string throws inside ReplacePlaceholders.
                    string newAccessToken =
                        _connection.GetRefreshAccessToken(ReplacePlaceholders(RefreshTokenRequestUrl),
                            ReplacePlaceholders(RefreshTokenRequestParameters), format, RefreshToken, RefreshTokenHttpMethod);


                    // An empty result keeps the stored access token; the normal headers are
                    // restored next in either case.
                    if (!string.IsNullOrEmpty(newAccessToken))
                    {
                        _connection.AccessToken = newAccessToken;
                    }

                    ((GarbeNix.Common.Rest.RestConnection)_connection).Headers = Headers?.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList();
                }
                catch (WebException webException)
                {
                    // Only a WebException is wrapped with a refresh-specific message; the outer
                    // handler then reports it and rethrows.
                    throw new WebException(string.Format("Could not refresh the access token. Error was '{0}'", webException.Message), webException);
                }

                return _connection;
            }
            catch (Exception ex)
            {
                // Reports the message only if events were captured, then rethrows the original
                // exception.
                _events?.FireError(0, "AcquireConnection", ex.Message, "", 0);
                throw;
            }
        }

        /// <summary>
        /// Substitutes {ApiKey}, {ApiSecret} and {RefreshToken}, URL-encoded, in either the URL or
        /// the parameter string; a null input throws.
        /// </summary>
        private string ReplacePlaceholders(string refreshTokenRequestParameters)
        {

            // Example: with ApiKey "a b", the text "key={ApiKey}" becomes "key=a%20b".
            return refreshTokenRequestParameters.Replace("{ApiKey}", this.ApiKey == null ? null : Uri.EscapeDataString(this.ApiKey)).Replace("{ApiSecret}", GetApiSecret() == null ? null : Uri.EscapeDataString(GetApiSecret())).Replace("{RefreshToken}", RefreshToken == null ? null : Uri.EscapeDataString(RefreshToken));
        }

        public override string ConnectionString
        {
            // Built from the object on every read rather than from the stored base value, so it
            // reflects later property changes.
            get { return PropertyPersister.PersistObjectToConnectionString(this).ToString(); }
            set
            {
                // Stores the raw string in the base class before parsing it into properties.
                base.ConnectionString = value;
                this.HydrateObjectWithConnectionString(value);
            }
        }

        private void HydrateObjectWithConnectionString(string value)
        {
            try
            {
                // An empty string changes nothing and leaves the previous property values.
                if (!string.IsNullOrEmpty(value))
                {
                    this.ApiKey = PropertyPersister.GetValueFromConnectionString(value, "ApiKey", "");
                    this.ApiSecret = PropertyPersister.GetValueFromConnectionString(value, ApiSecretProperty, "");
                    this.AccessToken = PropertyPersister.GetValueFromConnectionString(value, "AccessToken", "");
                    this.ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "");
                    // If the lookup yields an empty string, Convert.ToInt32 throws, and the
                    // properties after this line are not set.
                    this.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""));
                    this.ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "");
                    this.ProxyPassword =PropertyPersister.GetValueFromConnectionString(value, ProxyPasswordProperty, "");
                    this.ApiReturnFormat = (Enums.ApiReturnFormat)PropertyPersister.GetValueFromConnectionString<int>(value, "ApiReturnFormat", 1);
                    this.AccessTokenExpirationDate = PropertyPersister.GetValueFromConnectionString(value, "AccessTokenExpirationDate ", "");
                    this.IsBearerToken = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "IsBearerToken", "false"));
                    this.RefreshToken = PropertyPersister.GetValueFromConnectionString(value, "RefreshToken", "");
                    this.RefreshTokenRequestUrl = PropertyPersister.GetValueFromConnectionString(value, "RefreshTokenRequestUrl", "");
                    this.RefreshTokenRequestParameters = PropertyPersister.GetValueFromConnectionString(value, "RefreshTokenRequestParameters", "");
                    this.AccessTokenJsonPath = PropertyPersister.GetValueFromConnectionString(value, "AccessTokenJsonPath", "");
                    this.ProxyAuthorizationScheme = (Common.Wrappers.AuthorizationScheme)PropertyPersister.GetValueFromConnectionString<int>(value, "ProxyAuthorizationScheme", 0);
                    this.RefreshTokenHttpMethod = (Enums.WebRequestMethod)PropertyPersister.GetValueFromConnectionString<int>(value, "RefreshTokenHttpMethod", 1);
                    this.ConfigurationFilePath = PropertyPersister.GetValueFromConnectionString(value, "ConfigurationFilePath", "");
                    // If the lookup yields an empty string, Convert.ToBoolean throws, so
                    // AccessTokenRegexGroupIndex is not set.
                    this.SkipRefreshToken = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "SkipRefreshToken", ""));
                    this.AccessTokenRegexGroupIndex = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString<int>(value, "AccessTokenRegexGroupIndex", 0));
                }
            }
            catch (Exception ex)
            {
                // Failures are reported only as information, and only when LoadPropertiesFromXml
                // has captured events.
                if (_events != null)
                {
                    bool arg = false;
                    _events.FireInformation(0,"HydrateObjectWithConnectionString",ex.ToString(),"",0, ref  arg);
                }
            }
        }

        public IList<IRestApiEndPoint> GetEndpoints()
        {
            List<IRestApiEndPoint> endpoints = new List<IRestApiEndPoint>();
            // With no path set or no file at that path, an empty list is returned without touching
            // the loader.
            if (string.IsNullOrEmpty(_configurationFilePath) || !System.IO.File.Exists(_configurationFilePath))
            {
                return endpoints;
            }

            ConfigurationFileLoader loader = RestConnectionConfigurationLoaderFactory.GetLoader(RestConnectionType.OAuth2);
            EndPointConfiguration configuration = loader.LoadConfiguration(_configurationFilePath);
            // Otherwise the list is replaced by whatever the OAuth2 configuration loader read from
            // the file.
            endpoints = configuration.EndPoints;

            return endpoints;
        }
    }
}
