using System;
using System.ComponentModel;
using System.Net;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    /// <summary>
    /// MarketoConnectionManager createsthe Marketo connection manager to be used in other components
    /// </summary>
    [DtsConnectionAttribute(
        ConnectionContact = "GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example",
        ConnectionType = "MarketoConnectionManagerTF",
        DisplayName = "TF Marketo Connection Manager",
        LocalizationType = typeof (MarketoConnectionManager),
        Description = "Connection manager for Task Factory Marketo",
        UITypeName =
                "GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.MarketoConnectionUI, " +
                "GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, " +
                "PublicKeyToken=47acf905d0337c39"
        )]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class MarketoConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        /// <summary>
        /// This holds the connection built by the most recent AcquireConnection. Each acquire
        /// replaces it and authenticates again.
        /// </summary>
        MarketoConnection _connection;
        IDTSInfoEvents _events;
        private int _proxyPort;
        /// <summary>
        /// These names are both the XML child element names and the connection string keys.
        /// Changing them breaks packages that were already saved.
        /// </summary>
        const string PasswordPropertyName = "Password";
        const string ProxyPasswordPropertyName = "ProxyProperty";
        string _hostPassword = string.Empty;
        string _proxyPassword = string.Empty;
        string _userName = string.Empty;
        /// <summary>
        /// This is the default base url, also used as the fallback when the connection string has
        /// no RestApiUrl key.
        /// </summary>
        string _customVersionUrl = "http://www.marketo.com";
        string _proxyUserName = string.Empty;
        string _proxyHost = string.Empty;

        public MarketoConnectionManager()
        {
        }

        /// <summary>
        /// marketo user name used to authenticate with the rest api
        /// </summary>
        [TaskPropertyAttribute]
        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        /// <summary>
        /// Set the password to a public varialbe that is not exposed to the expression builde in SSIS
        /// or the regular property browser, this saves the varialbe in a private string for use later.
        /// </summary>
        [PasswordPropertyText(true)]
        public string Password
        {
            // The password is write-only, so it is never read back through the property. Code that
            // needs the value calls GetPassword.
            set { _hostPassword = value; }
        }

        /// <summary>
        /// get the apssword from the protected variable withing the connection manager
        /// </summary>
        /// <returns>the password entered into the ui</returns>
        public string GetPassword()
        {
            return _hostPassword;
        }

        /// <summary>
        /// the url of the marketo rest api
        /// </summary>
        [TaskPropertyAttribute]
        public string RestApiUrl
        {
            get { return _customVersionUrl; }
            set { _customVersionUrl = value; }
        }

        /// <summary>
        /// get the proxy name of the preference proxy
        /// </summary>
        [TaskPropertyAttribute]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        /// <summary>
        /// proxy user name for the proxy credentials
        /// </summary>
        [TaskPropertyAttribute]
        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set { _proxyUserName = value; }
        }

        /// <summary>
        /// Set the proxy password to a public varialbe that is not exposed to the expression builde in SSIS
        /// or the regular property browser, this saves the varialbe in a private string for use later.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            // This property is write-only for the same reason as Password. GetProxyPassword reads
            // the value.
            set { _proxyPassword = value; }
        }

        /// <summary>
        /// get the proxy password from protected variable
        /// </summary>
        /// <returns> proxy password passed in during creation</returns>
        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        /// <summary>
        /// proxy port to use for all calls to the marketo host
        /// </summary>
        [TaskPropertyAttribute]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        /// <summary>
        /// load up the connection string from the proeprty node in the xml doc
        /// </summary>
        /// <param name="node">the root node where the connection string for this object is stored</param>
        /// <param name="infoEvents">object used to trak events and write to the SSIS logging</param>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                _events = infoEvents;
                var className = GetType().Name;
                // The element must be named after the runtime type, so a subclass expects its own
                // element name.
                if (node.Name != className)
                {
                    throw new Exception("Unexpected node encountered when trying to find class configuration node; found node with name of " + className);
                }
                var connectionStr = node.GetAttribute("ConnectionString", "");
                // An absent or empty attribute leaves the current property values untouched.
                if (!string.IsNullOrEmpty(connectionStr))
                {
                    ConnectionString = connectionStr;
                }

                // Passwords are stored as separate child elements, so they are applied after the
                // connection string and override any password it carried.
                foreach (XmlNode prop in node.ChildNodes)
                {
                    if (prop.Name == PasswordPropertyName)
                    {
                        _hostPassword = prop.InnerText;
                    }
                    if (prop.Name == ProxyPasswordPropertyName)
                    {
                        _proxyPassword = prop.InnerText;
                    }
                }
            }
            catch (Exception ex)
            {
                // Load failures are reported through the events object instead of being thrown.
                // Any fields already set before the failure are kept.
                infoEvents.FireError(0, "LoadFromXml Method", ex.ToString(), "", 0);
            }
        }

        /// <summary>
        /// save the connection string to the configuration xml document
        /// </summary>
        /// <param name="doc">the xml document to save the properties into</param>
        /// <param name="infoEvents">object used to trak events and write to the SSIS logging</param>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            var className = GetType().Name;

            var rootElement = doc.CreateElement(string.Empty, className, string.Empty);
            // The root element is appended directly to the document passed in.
            doc.AppendChild(rootElement);
            // store connection string attribute
            var attri = doc.CreateAttribute("ConnectionString");
            attri.Value = ConnectionString;
            rootElement.Attributes.Append(attri);

            // Empty passwords are not written at all, so reloading leaves those fields at their
            // empty defaults.
            if (!string.IsNullOrEmpty(_hostPassword))
            {
                rootElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, PasswordPropertyName, _hostPassword));
            }
            if (!string.IsNullOrEmpty(_proxyPassword))
            {
                rootElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyPasswordPropertyName, _proxyPassword));
            }
        }

        /// <inheritdoc />
        /// <summary>
        /// releases the current marketo connection
        /// </summary>
        /// <param name="connection">the marketo connection object</param>
        public override void ReleaseConnection(object connection)
        {
            // Only the local reference is dropped here. The next acquire builds and authenticates
            // a new connection anyway.
            _connection = null;
            base.ReleaseConnection(connection);
        }

        /// <inheritdoc />
        /// <summary>
        /// creates a new marketo connection and authenticates it
        /// </summary>
        /// <param name="txn">the object used track transactions</param>
        /// <returns>an authenticated marketo connection utilizing the properties of the connection manager</returns>
        public override object AcquireConnection(object txn)
        {
            WebProxy proxyObject = null;
            // A proxy is used only when a host is set. The port and credentials are ignored
            // otherwise.
            if (!string.IsNullOrEmpty(ProxyHost))
            {
                proxyObject = new WebProxy(ProxyHost, ProxyPort)
                {
                    Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword())
                };
            }

            _connection = new MarketoConnection();
            if (proxyObject != null)
            {
                _connection.Proxy = proxyObject;
            }
            _connection.RestAuthenticationUrl = RestApiUrl;
            // Authentication runs on every acquire, so each acquire makes a token request, and an
            // authentication error surfaces here.
            _connection.Authenticate(UserName, GetPassword());

            return _connection;
        }

        /// <inheritdoc />
        /// <summary>
        /// gets the connection string from the full connection string saved in the SSIS package
        /// </summary>
        public override string ConnectionString
        {
            get
            {
                // The getter is rebuilt from the current properties, so it can differ from the
                // string last assigned.
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                // The base value is stored before parsing, so it is kept even if parsing stops
                // partway.
                base.ConnectionString = value;
                SetValuesByConnectionString(value);
            }
        }

        /// <summary>
        /// deconstructs the connection string and gets the parameters and sets the public properties
        /// </summary>
        /// <param name="connectionStringToUse">
        /// the connection tijs is pulled from the control flow in the SSIS package and saved built
        /// by the connection manager
        /// </param>
        void SetValuesByConnectionString(string connectionStringToUse)
        {
            try
            {
                // A null or empty string changes no properties.
                if (!string.IsNullOrEmpty(connectionStringToUse))
                {
                    UserName = PropertyPersister.GetValueFromConnectionString(connectionStringToUse, "UserName", "");
                    Password = PropertyPersister.GetValueFromConnectionString(connectionStringToUse, PasswordPropertyName, "");
                    // A missing RestApiUrl falls back to the same default as the field
                    // initializer.
                    RestApiUrl = PropertyPersister.GetValueFromConnectionString(connectionStringToUse,
                                                                                "RestApiUrl",
                                                                                "http://www.marketo.com");
                    ProxyHost = PropertyPersister.GetValueFromConnectionString(connectionStringToUse, "ProxyHost", "");
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connectionStringToUse, "ProxyPort", ""));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(connectionStringToUse, "ProxyUserName", "");
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(connectionStringToUse, ProxyPasswordPropertyName, "");
                }
            }
            catch (Exception ex)
            {
                // Parse errors are logged only if LoadFromXML has already supplied an events
                // object. Otherwise they are silently dropped.
                if (_events != null)
                {
                    bool fire = false;
                    _events.FireInformation(0, "SetValuesByConnectionString Method", ex.ToString(), "", 0, ref fire);
                }
            }
        }
    }
}
