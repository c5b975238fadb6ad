/*
 * Exposes a REST endpoint to SSIS packages as a connection manager that builds a basic
 * RestConnection from user, proxy and authentication settings. Settings travel in the connection
 * string: reading ConnectionString serialises the current properties, and setting it parses them
 * back into the fields. Package XML holds that string and the header list as attributes, with the
 * two passwords as separate sensitive child elements. AcquireConnection creates a new connection,
 * adds a proxy and runs Authenticate when the matching settings are present, and reports failures
 * as information events while returning null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Xml;

using Microsoft.SqlServer.Dts.Runtime;


using GarbeNix.Common;
using GarbeNix.Common.Wrappers;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using DtsConnection = Microsoft.SqlServer.Dts.Runtime.DtsConnectionAttribute;
using LocalizationSupport = GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager.RestConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager
{
    /// <summary>
    /// Registers the class with the Dts runtime under connection type "RestConnectionManagerTF",
    /// naming this class for localization and giving the UI type used by the designer.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsConnection(ConnectionType = "RestConnectionManagerTF",
        DisplayName = "TF Rest Connection Manager",
        Description = "Connection manager for Task Factory Components Using Basic Authentication",
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        LocalizationType = typeof(LocalizationSupport),
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.RestConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]

    public class RestConnectionManager : RestConnectionManagerBase
    {
        /// <summary>
        /// The connection from the latest AcquireConnection call; each call replaces it and
        /// ReleaseConnection clears it.
        /// </summary>
        private RestConnection.RestConnection _connection;
        /// <summary>
        /// Set only by LoadPropertiesFromXml; until then, failures in AcquireConnection and
        /// HydrateObjectWithConnectionString are reported nowhere.
        /// </summary>
        private IDTSInfoEvents _events;
        private int _proxyPort;
        private string _password = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _userName = string.Empty;
        private string _restApiUrl = "";
        private string _proxyUserName = string.Empty;
        private string _proxyHost = string.Empty;
        private bool _skipAuthentication;
        private bool _useBase64AuthenticationHeader;
        private string _successfulAuthenticationToken = string.Empty;
        /// <summary>
        /// Element names for the two passwords in package XML, also used as their connection-string
        /// keys, so load, save and hydration all rely on these same constants.
        /// </summary>
        const string PasswordProperty = "Password";
        const string ProxyPasswordProperty = "ProxyProperty";
        private AuthorizationScheme _proxyAuthorizationScheme;

        [TaskPropertyAttribute]
        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        /// <summary>
        /// Write-only: code reads the value back through GetPassword.
        /// </summary>
        [PasswordPropertyText(true)]
        public string Password
        {
            set { _password = value; }
        }

        public string GetPassword()
        {
            return _password;
        }

        [TaskProperty]
        public string RestAuthenticationUrl
        {
            get { return _restApiUrl; }
            set { _restApiUrl = value; }
        }

        [TaskProperty]
        public String ProxyHost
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

        [TaskProperty]
        public bool SkipAuthentication
        {
            get { return _skipAuthentication; }
            set { _skipAuthentication = value; }
        }

        [TaskProperty]
        public bool UseBase64AuthenticationHeader
        {
            get { return _useBase64AuthenticationHeader; }
            set { _useBase64AuthenticationHeader = value; }
        }

        [TaskProperty]
        public string SuccessfulAuthenticationToken
        {
            get { return _successfulAuthenticationToken; }
            set { _successfulAuthenticationToken = value; }
        }

        /// <summary>
        /// Write-only like Password; GetProxyPassword returns the stored value.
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
        public AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return _proxyAuthorizationScheme; }
            set { _proxyAuthorizationScheme = value; }
        }

        public override void LoadPropertiesFromXml(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                // Stored first so that hydration errors raised by the ConnectionString setter
                // below can be reported.
                _events = infoEvents;
                string loadType = GetType().Name;

                // The element name must equal the runtime type name written by
                // SavePropertiesToXml; a mismatch is caught below and reported through FireError,
                // leaving every property as it was.
                if (node.Name != loadType)
                {
                    throw new Exception("Persisted element is not of type " + loadType);
                }


                string connectionString = node.GetAttribute("ConnectionString", "");
                if (!string.IsNullOrEmpty(connectionString))
                {
                    // Setting ConnectionString also fills every property, passwords included, from
                    // the string.
                    ConnectionString = connectionString;
                }

                var headersNode = node.Attributes.GetNamedItem("Headers");
                if (headersNode != null)
                {
                    Headers = ListToXmlSerializer.DeserializeListObject<Header>(headersNode.Value);
                }


                // Child elements are read after the connection string, so their password values
                // replace any taken from it; other child names are ignored.
                foreach (XmlNode child in node.ChildNodes)
                {
                    if (child.Name == PasswordProperty)
                    {
                        _password = child.InnerText;
                    }
                    if (child.Name == ProxyPasswordProperty)
                    {
                        _proxyPassword = child.InnerText;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are reported rather than rethrown, so the caller sees no exception and
                // keeps whatever was loaded before the failure.
                infoEvents.FireError(0, "LoadFromXML", ex.ToString(), "", 0);
            }
        }

        public override void SavePropertiesToXml(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            string persistType = GetType().Name;

            XmlElement connectionManagerElement = doc.CreateElement(string.Empty, persistType, string.Empty);

            // Appended straight to doc, so the element becomes the document's root.
            doc.AppendChild(connectionManagerElement);

            XmlAttribute attribute = doc.CreateAttribute("ConnectionString");
            attribute.Value = ConnectionString;
            connectionManagerElement.Attributes.Append(attribute);

            XmlAttribute headerAttribute = doc.CreateAttribute("Headers");
            headerAttribute.Value = ListToXmlSerializer.SerializeListObject((List<Header>)Headers);
            connectionManagerElement.Attributes.Append(headerAttribute);

            // Empty passwords write no element, so on load the matching field keeps whatever the
            // connection string gave.
            if (!string.IsNullOrEmpty(_password))
            {
                connectionManagerElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, PasswordProperty,
                    _password));
            }

            if (!string.IsNullOrEmpty(_proxyPassword))
            {
                connectionManagerElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc,
                    ProxyPasswordProperty, _proxyPassword));
            }
        }

        public override void ReleaseConnection(object connection)
        {
            // Drops this manager's reference before the base release runs.
            _connection = null;
            base.ReleaseConnection(connection);
        }

        public override object AcquireConnection(object txn)
        {
            try
            {
                // Each call builds a fresh connection, reading the property values at this point.
                _connection = new RestConnection.RestConnection
                {
                    UserName = UserName,
                    Password = GetPassword(),
                    UseBase64AuthenticationHeader = UseBase64AuthenticationHeader,
                    ApiReturnFormat = ApiReturnFormat,
                    SkipAuthentication = _skipAuthentication
                };
                _connection.Headers = Headers;

                // A proxy is set only when a host is given; ProxyPort is passed as stored, 0
                // included, and the credentials use the stored proxy user and password.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    _connection.ProxyAuthenticationScheme = ProxyAuthorizationScheme;
                    var proxy = new WebProxy(ProxyHost, ProxyPort)
                    {
                        Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword())
                    };
                    _connection.Proxy = proxy;
                }
                // Authentication runs only when an authentication URL is set, passing the user
                // name and password, and its reply is kept on the connection; without a URL,
                // AuthenticationResults is set to empty.
                if (!string.IsNullOrEmpty(RestAuthenticationUrl))
                {
                    _connection.RestAuthenticationUrl = RestAuthenticationUrl;
                    _connection.SuccessfulAuthenticationToken = SuccessfulAuthenticationToken;
                    _connection.AuthenticationResults = _connection.Authenticate(UserName, GetPassword());
                }
                else
                {
                    _connection.AuthenticationResults = string.Empty;
                }
                return _connection;
            }
            catch (Exception ex)
            {
                // Any failure, authentication included, returns null instead of throwing; the
                // message goes out as an information event, not as an error.
                if (_events == null) return null;
                var fireAgain = false;
                _events.FireInformation(0, "AcquireConnection", ex.Message, "", 0, ref fireAgain);
                return null;
            }
        }

        public override string ConnectionString
        {
            // Built afresh from the current properties on every read.
            get { return PropertyPersister.PersistObjectToConnectionString(this).ToString(); }

            set
            {
                // The base keeps the raw string before the fields are parsed from it.
                base.ConnectionString = value;
                HydrateObjectWithConnectionString(value);
            }
        }

        private void HydrateObjectWithConnectionString(string value)
        {
            try
            {
                // A null or empty string leaves every property unchanged.
                if (!string.IsNullOrEmpty(value))
                {
                    // Keys are read in this order; an exception at any step, such as a non-numeric
                    // ProxyPort, skips every later key and leaves those properties at their old
                    // values.
                    UserName = PropertyPersister.GetValueFromConnectionString(value, "UserName");
                    Password = PropertyPersister.GetValueFromConnectionString(value, PasswordProperty);
                    RestAuthenticationUrl = PropertyPersister.GetValueFromConnectionString(value, "RestAuthenticationUrl");
                    ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost");
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort"));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName");
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(value, ProxyPasswordProperty);
                    // Numeric values are cast straight to the enum types, with no range check.
                    ProxyAuthorizationScheme = (AuthorizationScheme)PropertyPersister.GetValueFromConnectionString<int>(value, "ProxyAuthorizationScheme", 0);
                    SkipAuthentication = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString<bool>(value, "SkipAuthentication", false));
                    SuccessfulAuthenticationToken = PropertyPersister.GetValueFromConnectionString(value, "SuccessfulAuthenticationToken");
                    UseBase64AuthenticationHeader = PropertyPersister.GetValueFromConnectionString<bool>(value, "UseBase64AuthenticationHeader");
                    ApiReturnFormat = (Enums.ApiReturnFormat)PropertyPersister.GetValueFromConnectionString<int>(value, "ApiReturnFormat", 1);
                }
            }
            catch (Exception ex)
            {
                // Without events from a load, parse failures are dropped silently.
                if (_events == null) return;
                var fireAgain = false;
                _events.FireInformation(0, "HydrateObjectWithConnectionString", ex.ToString(), "", 0, ref fireAgain);
            }
        }
    }
}
