/*
 * An SSIS connection manager that stores REST credentials, proxy settings and options, and hands
 * out a configured RestConnection. Settings round-trip through the connection string: the getter
 * serializes every property through PropertyPersister, and the setter parses the values back via
 * LoadProperties. The two passwords have write-only properties, are read through GetPassword and
 * GetProxyPassword, and are saved to package XML as separate sensitive child elements.
 * AcquireConnection copies the settings into a new RestConnection and authenticates only when an
 * authentication URL is set; on any failure it returns null. GetEndpoints reads endpoint
 * definitions from an optional configuration file.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;
using System.Xml;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager
{
    /// <summary>
    /// ConnectionType is the key SSIS registers this manager under, and UITypeName is the
    /// assembly-qualified editor class opened at design time.
    /// </summary>
    [DtsConnection(ConnectionType = "RestConnectionManagerTF"
        , DisplayName = "TF Rest Connection Manager"
        , LocalizationType = typeof(RestConnectionManager)
        , Description = "Connection manager for Task Factory Components Using Basic Authentication"
        , UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.RestConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        , ConnectionContact = "GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.vendor.example;support@vendor.example")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class RestConnectionManager : RestConnectionManagerBase, IConfigurationEndpoints
    {
        // Private member variables
        private TaskFactory.ConnectionManagers.RestConnection.RestConnection conn;
        /// <summary>
        /// Set only in LoadPropertiesFromXml. Until then, failures in LoadProperties and
        /// AcquireConnection are swallowed without any event.
        /// </summary>
        private IDTSInfoEvents infoEvents;
        /// <summary>
        /// Child element names for the two passwords; Save and Load must use the same names.
        /// </summary>
        private const string PasswordProperty = "Password";
        private const string ProxyProperty = "ProxyProperty";
        private GarbeNix.Common.Wrappers.AuthorizationScheme proxyAuthorizationScheme;
        private string userName = string.Empty;
        private string restAuthenticationUrl = "";
        private string proxyHost = string.Empty;
        private string proxyUserName = string.Empty;
        private string successfulAuthenticationToken = string.Empty;

        public RestConnectionManager()
        { }

        [TaskProperty()]
        public string UserName
        {
            get { return this.userName; }
            set { this.userName = value; }
        }

        /// <summary>
        /// Write-only. The value is read back through GetPassword, and LoadPropertiesFromXml may
        /// overwrite the field directly.
        /// </summary>
        [System.ComponentModel.PasswordPropertyText(true)]
        public string Password
        {
            set { this.password = value; }
        }

        public string GetPassword()
        {
            return this.password;
        }

        [TaskProperty()]
        public string RestAuthenticationUrl
        {
            get { return this.restAuthenticationUrl; }
            set { this.restAuthenticationUrl = value; }
        }

        [TaskProperty()]
        public string ProxyHost
        {
            get { return this.proxyHost; }
            set { this.proxyHost = value; }
        }

        [TaskProperty()]
        public string ProxyUserName
        {
            get { return this.proxyUserName; }
            set { this.proxyUserName = value; }
        }

        [TaskProperty]
        public bool SkipAuthentication { get; set; }
        [TaskProperty]
        public bool UseBase64AuthenticationHeader { get; set; }

        [TaskProperty()]
        public string SuccessfulAuthenticationToken
        {
            get { return this.successfulAuthenticationToken; }
            set { this.successfulAuthenticationToken = value; }
        }

        /// <summary>
        /// Starts empty, so SavePropertiesToXml writes no password element until one is set.
        /// </summary>
        private string password = string.Empty;

        [System.ComponentModel.PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { this.proxyPassword = value; }
        }

        public string GetProxyPassword()
        {
            return this.proxyPassword;
        }

        /// <summary>
        /// Stays 0 unless set; AcquireConnection passes it to WebProxy unchanged.
        /// </summary>
        private int proxyPort = 0;

        [TaskProperty()]
        public int ProxyPort
        {
            get { return this.proxyPort; }
            set { this.proxyPort = value; }
        }

        [TaskProperty()]
        public GarbeNix.Common.Wrappers.AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return this.proxyAuthorizationScheme; }
            set { this.proxyAuthorizationScheme = value; }
        }
        private string proxyPassword = string.Empty;

        /// <summary>
        /// Read by GetEndpoints; an empty path or a missing file yields no endpoints.
        /// </summary>
        [TaskProperty()]
        public string ConfigurationFilePath { get; set; }


        /// <summary>
        /// Order matters: the connection string is applied first and sets both passwords through
        /// LoadProperties, then the sensitive child elements overwrite them, so the XML elements
        /// win.
        /// </summary>
        public override void LoadPropertiesFromXml(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                this.infoEvents = infoEvents;

                String type = this.GetType().Name;

                // The element name must equal the runtime type name that SavePropertiesToXml
                // writes. A mismatch throws and is reported through FireError below.
                if (node.Name != type)
                {
                    throw new Exception("Invalid Neta of RestConnectionManager element. Should be " + type);
                }

                string connString = node.GetAttribute("ConnectionString", "");

                if (!string.IsNullOrEmpty(connString))
                {
                    // Goes through the ConnectionString setter, which runs LoadProperties on the
                    // value.
                    this.ConnectionString = connString;
                }

                XmlNode attr = node.Attributes.GetNamedItem("Headers");

                if (attr != null)
                {
                    // The Headers attribute is optional; without it the headers keep their current
                    // value.
                    Headers = ListToXmlSerializer.DeserializeListObject<Header>(attr.Value);
                }

                foreach (XmlNode fnode in node.ChildNodes)
                {
                    if (fnode.Name == PasswordProperty)
                        this.password = fnode.InnerText;

                    if (fnode.Name == ProxyProperty)
                        this.proxyPassword = fnode.InnerText;

                }
            }
            catch (Exception ex)
            {
                // Reports through the parameter rather than the field. Values assigned before the
                // failure remain.
                infoEvents.FireError(0, "Load Issues: ", ex.ToString(), "", 0);
            }

        }

        /// <summary>
        /// Writes an element named after the runtime type, holding the connection string and the
        /// serialized headers as attributes and each non-empty password as a sensitive child.
        /// </summary>
        public override void SavePropertiesToXml(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            String type = this.GetType().Name;

            XmlElement element = doc.CreateElement(string.Empty, type, string.Empty);

            doc.AppendChild(element);

            XmlAttribute cs = doc.CreateAttribute("ConnectionString");

            cs.Value = this.ConnectionString;

            element.Attributes.Append(cs);

            XmlAttribute headersAttribute = doc.CreateAttribute("Headers");
            // Mirrors DeserializeListObject in LoadPropertiesFromXml.
            headersAttribute.Value = ListToXmlSerializer.SerializeListObject((List<TaskFactory.ConnectionManagers.RestConnection.Header>)Headers);
            element.Attributes.Append(headersAttribute);

            // An empty password writes no element, so on load the value from the connection string
            // stays.
            if (!string.IsNullOrEmpty(this.password))
            {
                element.AppendChild(PropertyPersister.CreateSensitiveElement(doc, PasswordProperty, this.password));
            }

            if (!string.IsNullOrEmpty(this.proxyPassword))
            {
                element.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyProperty, this.proxyPassword));
            }
        }

        public override void ReleaseConnection(object connection)
        {
            // Drops this manager's reference before the base class releases the object.
            this.conn = null;
            base.ReleaseConnection(connection);
        }

        public override object AcquireConnection(object txn)
        {
            try
            {
                // Each call builds a fresh connection and replaces the reference held from any
                // earlier call.
                this.conn = new TaskFactory.ConnectionManagers.RestConnection.RestConnection();

                this.conn.UserName = UserName;

                this.conn.Password = GetPassword();

                this.conn.UseBase64AuthenticationHeader = this.UseBase64AuthenticationHeader;
                this.conn.ApiReturnFormat = this.ApiReturnFormat;

                this.conn.SkipAuthentication = this.SkipAuthentication;

                conn.Headers = Headers;


                // A proxy is configured only when a host is given. Its credentials always come
                // from ProxyUserName and GetProxyPassword, even when those are empty.
                if (!string.IsNullOrEmpty(this.ProxyHost))
                {
                    this.conn.ProxyAuthenticationScheme = this.ProxyAuthorizationScheme;
                    System.Net.WebProxy proxy = new System.Net.WebProxy(this.ProxyHost, this.ProxyPort);
                    proxy.Credentials = new System.Net.NetworkCredential(this.ProxyUserName, this.GetProxyPassword());
                    this.conn.Proxy = proxy;

                }

                // Authentication runs only with an authentication URL, and its result is kept on
                // the connection. An exception from Authenticate falls to the catch block and
                // yields null.
                if (!string.IsNullOrEmpty(RestAuthenticationUrl))
                {
                    this.conn.RestAuthenticationUrl = RestAuthenticationUrl;
                    this.conn.SuccessfulAuthenticationToken = SuccessfulAuthenticationToken;

                    this.conn.AuthenticationResults = this.conn.Authenticate(this.UserName, this.GetPassword());
                }
                else
                {
                    this.conn.AuthenticationResults = string.Empty;
                }              

                return this.conn;

            }
            catch (Exception ex)
            {
                // Failures are raised as information rather than errors, and only once infoEvents
                // has been captured.
                if (this.infoEvents != null)
                {
                    bool fireAgain = false;
                    this.infoEvents.FireInformation(0, "REST Connection Exception", ex.Message, "", 0, ref fireAgain);
                }
            }

            // Reached only after an exception; callers receive null instead of a connection.
            return null;
        }

        public override string ConnectionString
        {
            get
            {
                // Built from the current property values on every read, not from the string stored
                // in the base class.
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                // The raw string is kept in the base, then parsed into the individual properties.
                base.ConnectionString = value;

                LoadProperties(value);
            }
        }

        private void LoadProperties(string connString)
        {
            try
            {
                // An empty or null string leaves all properties as they are.
                if (!string.IsNullOrEmpty(connString))
                {
                    // Assignments run in order. If one throws, for example the integer or boolean
                    // conversion, the later properties keep their previous values and the error
                    // goes only to an information event.
                    this.UserName = PropertyPersister.GetValueFromConnectionString(connString, "UserName", "");
                    this.Password = PropertyPersister.GetValueFromConnectionString(connString, "Password", "");
                    this.RestAuthenticationUrl = PropertyPersister.GetValueFromConnectionString(connString, "RestAuthenticationUrl", "");
                    this.ProxyHost = PropertyPersister.GetValueFromConnectionString(connString, "ProxyHost", "");
                    this.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connString, "ProxyPort", ""));
                    this.ProxyUserName = PropertyPersister.GetValueFromConnectionString(connString, "ProxyUserName", "");
                    this.ProxyPassword = PropertyPersister.GetValueFromConnectionString(connString, "ProxyPassword", "");
                    // Defaults to scheme value 0 when the key is absent.
                    this.ProxyAuthorizationScheme = (GarbeNix.Common.Wrappers.AuthorizationScheme)PropertyPersister.GetValueFromConnectionString(connString, "ProxyAuthorizationScheme", 0);
                    this.SkipAuthentication = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connString, "SkipAuthentication", false));
                    this.SuccessfulAuthenticationToken = PropertyPersister.GetValueFromConnectionString(connString, "SuccessfulAuthenticationToken", "");
                    this.UseBase64AuthenticationHeader = PropertyPersister.GetValueFromConnectionString(connString, "UseBase64AuthenticationHeader", false);
                    // Defaults to format value 1 when the key is absent.
                    this.ApiReturnFormat = (Enums.ApiReturnFormat)PropertyPersister.GetValueFromConnectionString(connString, "ApiReturnFormat", 1);
                    this.ConfigurationFilePath = PropertyPersister.GetValueFromConnectionString(connString, "ConfigurationFilePath", "");
                }
            }
            catch (Exception ex)
            {
                if (this.infoEvents != null)
                {
                    bool fireAgain = false;
                    this.infoEvents.FireInformation(0, "Rest Connection Manager Load Connection String", ex.ToString(), "", 0, ref fireAgain);
                }
            }
        }
        /// <summary>
        /// Returns an empty list when no configuration file is set or the file does not exist.
        /// Otherwise it loads the file with the loader for the Basic connection type and returns
        /// that configuration's EndPoints list. Loader exceptions are not caught here.
        /// </summary>
        public IList<Models.IRestApiEndPoint> GetEndpoints()
        {
            IList<Models.IRestApiEndPoint> endpoints = new List<Models.IRestApiEndPoint>();

            if (string.IsNullOrEmpty(ConfigurationFilePath) || !System.IO.File.Exists(ConfigurationFilePath))
            {
                return endpoints;
            }

            var configLoader = Models.RestConnectionConfigurationLoaderFactory.GetLoader(Models.RestConnectionType.Basic);

            var config = configLoader.LoadConfiguration(ConfigurationFilePath);

            endpoints = config.EndPoints;

            return endpoints;
        }
    }
}
