using System;
using System.ComponentModel;
using System.Net;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.Marketo;

namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    /// <summary>
    /// Represents a Connection Manager for Marketo
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsConnection(ConnectionType = "MarketoConnectionManagerTF",
         DisplayName = "TF Marketo Connection Manager",
        Description = "Connection manager for Task Factory Marketo",
        LocalizationType = typeof (MarketoConnectionManager),
        ConnectionContact = "Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.MarketoConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    public class MarketoConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        #region constants

        /// <summary>
        /// The connection is rebuilt and re-authenticated on every AcquireConnection call and
        /// cleared again on release.
        /// </summary>
        private MarketoConnection _connection;
        private IDTSInfoEvents _events;
        /// <summary>
        /// The password fields start empty rather than null, so the IsNullOrEmpty checks in
        /// SaveToXML skip them until a value is set.
        /// </summary>
        private string _password = string.Empty;
        private int _proxyPort = 0;
        private string _proxyPassword = string.Empty;
        private string _proxyUserName = string.Empty;
        private string _userName = string.Empty;
        /// <summary>
        /// This name is both the XML child element name and the connection string key, so changing
        /// it breaks reading of saved packages.
        /// </summary>
        private const string PasswordProperty = "Password";
        private string _restApiUrl = "https://rest.mktorest.com/v1/";
        /// <summary>
        /// The proxy password is stored under the key "ProxyProperty", not "ProxyPassword"; saved
        /// packages and connection strings depend on this exact name.
        /// </summary>
        private const string ProxyPasswordProperty = "ProxyProperty";
        private string _proxyHost = string.Empty;
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the user name.
        /// </summary>
        /// <value>The user name.</value>
        [TaskProperty]
        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        /// <summary>
        /// Sets the password.
        /// </summary>
        /// <value>The password.</value>
        [PasswordPropertyText(true)]
        public string Password
        {
            // The password is write-only as a property so it is not exposed as a readable task
            // property; callers read it through GetPassword.
            set { _password = value; }
        }

        /// <summary>
        /// Gets the password.
        /// </summary>
        /// <returns></returns>
        public string GetPassword()
        {
            return _password;
        }

        /// <summary>
        /// Gets or sets the REST API URL.
        /// </summary>
        /// <value>The REST API URL.</value>
        [TaskProperty]
        public string RestApiUrl
        {
            get { return _restApiUrl; }
            set { _restApiUrl = value; }
        }

        /// <summary>
        /// Gets or sets the proxy host.
        /// </summary>
        /// <value>The proxy host.</value>
        [TaskProperty]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        /// <summary>
        /// Gets or sets the proxy user name.
        /// </summary>
        /// <value>The proxy user name.</value>
        [TaskProperty]
        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set { _proxyUserName = value; }
        }

        /// <summary>
        /// Sets the proxy password.
        /// </summary>
        /// <value>The proxy password.</value>
        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        /// <summary>
        /// Gets the proxy password.
        /// </summary>
        /// <returns></returns>
        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        /// <summary>
        /// Gets or sets the proxy port.
        /// </summary>
        /// <value>The proxy port.</value>
        [TaskProperty]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        #endregion Properties
      
        #region DTS Functions

        /// <summary>
        /// Loads the connection manager from XML.
        /// </summary>
        /// <param name="node">The node.</param>
        /// <param name="infoEvents">The info events.</param>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                _events = infoEvents;
                var elementName = GetType().Name;
                // The root element must carry this class's type name, which matches what SaveToXML
                // writes.
                if (node.Name == elementName)
                {
                    //Check for the ConnectionString Attribute.
                    var connectionString = node.GetAttribute("ConnectionString", "");
                    // An empty attribute is skipped so the defaults, such as the REST URL, are
                    // kept.
                    if (!string.IsNullOrEmpty(connectionString))
                        ConnectionString = connectionString;

                    // The passwords are read after the connection string, so a value found in a
                    // child element overwrites any value the connection string set.
                    foreach (XmlNode n in node.ChildNodes)
                    {
                        if (n.Name == PasswordProperty)
                            _password = n.InnerText;

                        if (n.Name == ProxyPasswordProperty)
                            _proxyPassword = n.InnerText;
                    }
                }
                else
                    throw new Exception("Persisted element is not of type " + elementName);
            }
            catch (Exception ex)
            {
                // Load failures are reported as package errors instead of being thrown, leaving
                // the fields as far as they were loaded.
                infoEvents.FireError(0, "LoadFromXML", ex.ToString(), "", 0);
            }
        }

        /// <summary>
        /// Saves the connection manager to XML.
        /// </summary>
        /// <param name="doc">The doc.</param>
        /// <param name="infoEvents">The info events.</param>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            var elementName = GetType().Name;
            var element = doc.CreateElement(string.Empty, elementName, string.Empty);
            doc.AppendChild(element);

            //Write the connection string
            var connectionString = doc.CreateAttribute("ConnectionString");
            connectionString.Value = ConnectionString;
            element.Attributes.Append(connectionString);

            // A password is written as a separate sensitive element only when it is non-empty, so
            // an empty password leaves no child element.
            if (!string.IsNullOrEmpty(_password))
                element.AppendChild(PropertyPersister.CreateSensitiveElement(doc, PasswordProperty, _password));

            if (!string.IsNullOrEmpty(_proxyPassword))
                element.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyPasswordProperty, _proxyPassword));
        }
        #endregion


        #region Package Related Functions (ConnectionManagerBase)

        /// <summary>
        /// Releases all resources.
        /// </summary>
        public override void ReleaseConnection(Object connection)
        {
            _connection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// Creates a new instance of the connection.
        /// </summary>
        /// <param name="txn">The PSM aquiring the connection.</param>
        /// <returns>A new instance of the connection.</returns>
        public override Object AcquireConnection(Object txn)
        {
            
            WebProxy proxy = null;

            // The proxy is used only when a host is given; ProxyPort keeps its value, 0 by
            // default, when the port is missing.
            if (!string.IsNullOrEmpty(ProxyHost))
                proxy = new WebProxy(ProxyHost, ProxyPort) {Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword())};

            _connection = new MarketoConnection();

            if (proxy!=null)
                _connection.Proxy = proxy;

            // The URL must be set before Authenticate, which uses it.
            _connection.RestAuthenticationUrl = RestApiUrl;
            _connection.Authenticate(UserName, GetPassword());
                
          return _connection;
        }

        /// <summary>
        /// Gets or sets the connection string.
        /// </summary>
        /// <value>The connection string.</value>
        public override string ConnectionString
        {
            get
            {
                // The string is built from the current property values, so it reflects changes
                // made after it was last set.
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                // The base value is stored first, then parsed into the individual properties.
                base.ConnectionString = value;
                HydrateObjectWithConnectionString(value);
            }
        }

        #endregion

        #region fields

        /// <summary>
        /// Hydrates the object with connection string.
        /// </summary>
        /// <param name="value">The value.</param>
        private void HydrateObjectWithConnectionString(string value)
        {
            try
            {
                // A null or empty string leaves every property unchanged instead of resetting it.
                if (!string.IsNullOrEmpty(value))
                {
                    UserName = PropertyPersister.GetValueFromConnectionString(value, "UserName", "");
                    Password = PropertyPersister.GetValueFromConnectionString(value, PasswordProperty, "");
                    RestApiUrl = PropertyPersister.GetValueFromConnectionString(value, "RestApiUrl",
                        "https://rest.mktorest.com/v1/");

                    ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "");
                    // A non-numeric port throws here; the catch then leaves the proxy user name
                    // and proxy password unchanged because they are assigned after this line.
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "0"));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "");
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(value, ProxyPasswordProperty, "");
                }
            }
            catch (Exception ex)
            {
                if (_events != null)
                {
                    var cancel = false;
                    // Parse failures are reported only as information, and only once LoadFromXML
                    // has supplied the events.
                    _events.FireInformation(0,
						"HydrateObjectWithConnectionString", ex.ToString(), "", 0, ref cancel);
                }
            }
        }
        #endregion
    }
}
