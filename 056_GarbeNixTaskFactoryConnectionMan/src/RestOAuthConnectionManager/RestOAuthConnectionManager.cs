using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Xml;

using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.Common.Rest;
using GarbeNix.Common.Wrappers;

using Header = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header;
using IRestReturnsAuthenticationResults = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.IRestReturnsAuthenticationResults;
using RestOAuthConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.RestOAuthConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager
{
    /// <summary>
    /// The Rest connection manager is used to create a connection that can be used by any of the custom task in the Rest task list.
    /// </summary>
    [DtsConnection(
    ConnectionType = "RestOAuthConnectionManagerTF",
        DisplayName = "TF Rest OAuth Connection Manager",
        Description = "Connection manager for Task Factory Components Using OAuth Authentication",
        LocalizationType = typeof(GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager.RestOAuthConnectionManager),
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.RestOAuthConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuthConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        #region Private Variables
        private RestOAuthConnection _connection;
        private string _apiSecret = string.Empty;
        private string _tokenSecret = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _apiKey = string.Empty;
        private string _token = string.Empty;
        private string _proxyUserName = string.Empty;
        private string _proxyHost = string.Empty;
        private IDTSInfoEvents _events;
        /// <summary>
        /// Headers are persisted as a separate serialized attribute, not as part of the connection
        /// string.
        /// </summary>
        private List<Header> _headers = new List<Header>();

        private int _proxyPort = 0;

        private const string ApiSecretProperty = "ApiSecret";
        private const string TokenSecretProperty = "TokenSecret";
        /// <summary>
        /// The persisted element name is "ProxyProperty"; renaming it would stop packages saved
        /// earlier from loading their proxy password.
        /// </summary>
        private const string ProxyPasswordProperty = "ProxyProperty";

        private OAuth1RestConnection.SignatureTypes _signatureType;
        private string _realm = null;
        private string _verifier;
        private AuthorizationScheme _proxyAuthorizationScheme;
        #endregion

        #region Dts Events
        /// <summary>
        /// The load from XML is used to load the connection manager from a DTSX file.
        /// </summary>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                _events = infoEvents;
                string nodeName = this.GetType().Name;
                if (node.Name != nodeName)
                {
                    throw new Exception("Persisted element is not of type " + nodeName);
                }

                string connectionString = node.GetAttribute("ConnectionString", "");
                if (!string.IsNullOrEmpty(connectionString))
                {
                    ConnectionString = connectionString;
                }

                // If the Headers attribute is missing, the header list keeps its current value.
                var headerElement = node.Attributes.GetNamedItem("Headers");
                if (headerElement != null)
                {
                    _headers = ListToXmlSerializer.DeserializeListObject<Header>(headerElement.Value);
                }

                // Secret child elements are read after the connection string and override any
                // secrets hydrated from it.
                foreach (XmlNode child in node.ChildNodes)
                {
                    if (child.Name == ApiSecretProperty)
                    {
                        _apiSecret = child.InnerText;
                    }
                    if(child.Name == TokenSecretProperty)
                    {
                        _tokenSecret = child.InnerText;
                    }
                    if(child.Name == ProxyPasswordProperty)
                    {
                        _proxyPassword = child.InnerText;
                    }
                }
            }
            catch (Exception ex)
            {
                infoEvents.FireError(0, "LoadFromXML", ex.ToString(), "", 0);
            }
        }

        /// <summary>
        /// The save to XML is used to save the connection manager to the DTSX file.
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            string nodeName = this.GetType().Name;

            XmlElement connection = doc.CreateElement(string.Empty, nodeName, string.Empty);
            doc.AppendChild(connection);

            XmlAttribute connectionString = doc.CreateAttribute("ConnectionString");
            connectionString.Value = this.ConnectionString;
            connection.Attributes.Append(connectionString);

            XmlAttribute headers = doc.CreateAttribute("Headers");
            // The header list is always written, even when it is empty.
            headers.Value = ListToXmlSerializer.SerializeListObject(_headers);
            connection.Attributes.Append(headers);

            // Each secret is written only when it is non-empty, as a sensitive element named by
            // its constant.
            if(!string.IsNullOrEmpty(_apiSecret))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ApiSecretProperty, _apiSecret));
            }

            if(!string.IsNullOrEmpty(_tokenSecret))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, TokenSecretProperty, _tokenSecret));
            }

            if(!string.IsNullOrEmpty(_proxyPassword))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyPasswordProperty, _proxyPassword));
            }
        }

        /// <summary>
        /// The release connection is used to release the current connection/
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            _connection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// The acquire connection is used to establish a connection.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            try
            {
                // The cached connection is reused only when it already holds authentication
                // results; otherwise a new connection is built on every call.
                var connection = _connection as IRestReturnsAuthenticationResults;
                if (_connection != null && (connection != null && connection.AuthenticationResults != null))
                {
                    return _connection;
                }

                _connection = new RestOAuthConnection
                {
                   Headers = _headers == null? null: _headers.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList()
                };

                // A proxy is configured only when a host is set; the port, user name and scheme
                // are ignored otherwise.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    _connection.ProxyAuthenticationScheme = ProxyAuthorizationScheme;
                    var proxy = new WebProxy(ProxyHost, ProxyPort);
                    var credentials = new NetworkCredential(ProxyUserName, GetProxyPassword());
                    proxy.Credentials = credentials;
                    _connection.Proxy = proxy;
                }
                _connection.Realm = Realm;
                _connection.Verifier = Verifier;

                // Credentials are set last, after the realm, verifier and proxy, so the connection
                // is fully configured before signing.
                _connection.SetCredentials(this.ApiKey, this.GetApiSecret(),
                this.Token, this.GetTokenSecret(), this.SignatureType);

                return _connection;
            }
            catch (Exception ex)
            {
                if (_events != null)
                {
                    bool fireAgain = false;
                    // Only the exception message is reported, and the caller then receives null.
                    _events.FireInformation(0, "AcquireConnection", ex.Message, "", 0, ref fireAgain);
                }
            }

            return null;
        }

        /// <summary>
        ///  the connection string is used returns the String for all the properties of the connection manager.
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
                HydrateObjectWithConnectionString(value);
            }
        }

        // Converts the string to the properties 
        private void HydrateObjectWithConnectionString(string value)
        {
            // Properties are assigned in order; any conversion failure, such as a blank ProxyPort,
            // leaves the later ones unchanged.
            try
            {
                if (!string.IsNullOrEmpty(value))
                {
                    ApiKey =PropertyPersister.GetValueFromConnectionString(value, "ApiKey", "");
                    // Unlike the SharePoint manager, a blank secret here overwrites the current
                    // value with an empty string.
                    ApiSecret = PropertyPersister.GetValueFromConnectionString(value, ApiSecretProperty, "");
                    Token =PropertyPersister.GetValueFromConnectionString(value, "Token", "");
                    TokenSecret =PropertyPersister.GetValueFromConnectionString(value, TokenSecretProperty, "");
                    ProxyHost =PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "");
                    Realm = PropertyPersister.GetValueFromConnectionString(value, "Realm", "");
                    Verifier = PropertyPersister.GetValueFromConnectionString(value, "Verifier", "");
                    // The stored integer is cast directly to the enum, defaulting to 0 when it is
                    // absent.
                    SignatureType = (OAuth1RestConnection.SignatureTypes)Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "SignatureType", 0));
                    // A missing ProxyPort yields 0, so the user name, scheme and proxy password
                    // after it are still read.
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", 0));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "");
                    // This is a direct cast of the returned object, not a conversion, so it needs
                    // a value that can be unboxed as AuthorizationScheme.
                    ProxyAuthorizationScheme = (AuthorizationScheme)PropertyPersister.GetValueFromConnectionString(value, "ProxyAuthorizationScheme", 0);
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(value, ProxyPasswordProperty, "");
                }
            }
            catch (Exception ex)
            {
                if (_events != null)
                {
                    bool fireAgain = false;
                    _events.FireInformation(0, "HydrateObjectWithConnectionString", ex.ToString(), "", 0, ref fireAgain);
                }
            }
        }
        #endregion

        #region Exposed Properties

        public List<Header> Headers
        {
            get
            {
                return _headers;
            }
            set
            {
                _headers = value;
            }
        }

        /// <summary>
        /// This ApiKey property is used to store and retrieve the ApiKey value.
        /// </summary>
        [TaskProperty()]
        public string ApiKey
        {
            get
            {
                return _apiKey;
            }
            set
            {
                _apiKey = value;
            }
        }

        /// <summary>
        /// This Realm property is used to store and retrieve the Realm value.
        /// </summary>
        [TaskProperty()]
        public string Realm
        {
            get
            {
                return _realm;
            }
            set
            {
                _realm = value;
            }
        }

        /// <summary>
        /// This SignatureType property is used to store and retrieve the SignatureType value.
        /// </summary>
        [TaskProperty()]
        public OAuth1RestConnection.SignatureTypes SignatureType
        {
            get
            {
                return _signatureType;
            }
            set
            {
                // Setting the same value again does nothing.
                if (_signatureType == value)
                {
                    return;
                }
                _signatureType = value;
            }
        }

        /// <summary>
        /// This ApiSecret property is used to store and retrieve the ApiSecret value.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ApiSecret
        {
            set
            {
                _apiSecret = value;
            }
        }

        /// <summary>
        /// ApiSecret getter
        /// </summary>
        public string GetApiSecret()
        {
            return _apiSecret;
        }

        /// <summary>
        /// This Token property is used to store and retrieve the Token value.
        /// </summary>
        [TaskProperty()]
        public string Token
        {
            get
            {
                return _token;
            }

            set
            {
                _token = value;
            }
        }

        /// <summary>
        /// This Verifier property is used to store and retrieve the Verifier value.
        /// </summary>
        [TaskProperty()]
        public string Verifier
        {
            get
            {
                return _verifier;
            }
            set
            {
                _verifier = value;
            }
        }

        /// <summary>
        /// This TokenSecret property is used to store and retrieve the TokenSecret value.
        /// </summary>
        [PasswordPropertyText(true)]
        public string TokenSecret
        {
            set
            {
                _tokenSecret = value;
            }
        }

        /// <summary>
        /// TokenSecret getter
        /// </summary>
        public string GetTokenSecret()
        {
            return _tokenSecret;
        }

        /// <summary>
        /// This ProxyHost property is used to store and retrieve the ProxyHost value.
        /// </summary>
        [TaskProperty()]
        public string ProxyHost
        {
            get
            {
                return _proxyHost;
            }
            set
            {
                _proxyHost = value;
            }
        }

        /// <summary>
        /// This ProxyUserName property is used to store and retrieve the ProxyUserName value.
        /// </summary>
        [TaskProperty()]
        public string ProxyUserName
        {
            get
            {
                return _proxyUserName;
            }
            set
            {
                _proxyUserName = value;
            }
        }

        /// <summary>
        /// This ProxyPassword property is used to store and retrieve the ProxyPassword value.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set
            {
                _proxyPassword = value;
            }
        }

        /// <summary>
        /// ProxyPassword getter
        /// </summary>
        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        /// <summary>
        /// This ProxyPort property is used to store and retrieve the ProxyPort value.
        /// </summary>
        [TaskProperty]
        public int ProxyPort
        {
            get
            {
                return _proxyPort;
            }
            set
            {
                _proxyPort = value;
            }
        }

        [TaskProperty]
        public AuthorizationScheme ProxyAuthorizationScheme
        {
            get
            {
                return _proxyAuthorizationScheme;
            }
            set
            {
                _proxyAuthorizationScheme = value;
            }
        }


        #endregion
    }
}
