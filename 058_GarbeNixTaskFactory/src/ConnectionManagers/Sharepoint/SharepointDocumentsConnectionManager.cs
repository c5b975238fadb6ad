/*
 * Stores SharePoint server, credential, timeout, proxy and deployment settings for an SSIS
 * connection manager and hands out a SharePointConnection built from them on first use. Ordinary
 * settings travel in a connection string that PropertyPersister produces and parses. SaveToXML
 * also writes the two passwords as separate sensitive XML elements, and LoadFromXML reads them
 * after the connection string, so the element values win. AcquireConnection builds and caches one
 * connection until ReleaseConnection clears it. The user, URL, password and timeout setters also
 * update a cached connection, but proxy and deployment changes reach it only once it is rebuilt.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    [Microsoft.SqlServer.Dts.Runtime.DtsConnectionAttribute(ConnectionType = "SharePointDocumentsTF", DisplayName = "TF Sharepoint Documents Connection Manager", LocalizationType = typeof(SharepointDocumentsConnectionManager), Description = "Connection manager for Sharepoint Documents", UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.SharepointDocuments.SharepointDocumentsConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class SharepointDocumentsConnectionManager : Microsoft.SqlServer.Dts.Runtime.ConnectionManagerBase, Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist
    {
        /// <summary>
        /// Cached connection returned by AcquireConnection; it is null until the first acquire and
        /// again after ReleaseConnection.
        /// </summary>
        private SharePointConnection _sharePointConnection;
        private bool _useProxy = false;
        private string _proxyHost = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _proxyUser = string.Empty;
        private string _sharepointPassword = string.Empty;
        private string _sharepointUrl = string.Empty;
        private string _sharepointUser = string.Empty;
        /// <summary>
        /// Assigned only in LoadFromXML, so AcquireConnection and InflateFromConnectionString
        /// report their errors only after that call; before it, their errors are swallowed without
        /// any event.
        /// </summary>
        private Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents _infoEvents;
        private int _proxyPort = 0;
        /// <summary>
        /// The default of 60 matches the fallback used when the connection string has no Timeout
        /// entry.
        /// </summary>
        private int _sharepointTimeout = 60;
        private SharePointConnection.SharepointDeploymentType deploymentType;

        /// <summary>
        /// Expects an element named after the runtime class name, as SaveToXML writes it. Setting
        /// ConnectionString parses all settings, then the Sharepoint_Password and Proxy_Password
        /// children overwrite the passwords. Any failure, including a wrong element name, is
        /// reported through FireError instead of being thrown.
        /// </summary>
        public void LoadFromXML(System.Xml.XmlElement node, Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents infoEvents)
        {

            try
            {
                // Stored first so that errors raised while parsing the connection string below can
                // be reported.
                _infoEvents = infoEvents;
                string validatingType = this.GetType().Name;

                if (node.Name != validatingType)
                    throw new System.Exception("Argument Exception: Expected " + validatingType);

                //Save our connection string
                string cs = node.GetAttribute("ConnectionString", "");
                // An empty or missing attribute leaves the current settings untouched.
                if (!string.IsNullOrEmpty(cs))
                    this.ConnectionString = cs;

                foreach (System.Xml.XmlNode xn in node.ChildNodes)
                {
                    //Inject our password here
                    if (xn.Name == "Sharepoint_Password")
                        _sharepointPassword = xn.InnerText;

                    //Inject our proxy password here
                    if (xn.Name == "Proxy_Password")
                        _proxyPassword = xn.InnerText;
                }

                return;
            }
            catch (System.Exception Ex)
            {
                infoEvents.FireError(0, "Error occurred during loading XML", Ex.ToString(), "", 0);
            }
        }

        /// <summary>
        /// Writes one element named after the class, with the connection string as an attribute,
        /// and appends it directly to the document. Empty passwords get no child element, so
        /// loading such XML keeps whatever password the connection string supplied.
        /// </summary>
        public void SaveToXML(System.Xml.XmlDocument doc, Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents infoEvents)
        {
            string validatingType = this.GetType().Name;
            System.Xml.XmlElement docElem = doc.CreateElement(string.Empty, validatingType, string.Empty);
            doc.AppendChild(docElem);

            System.Xml.XmlAttribute cSAttribute = doc.CreateAttribute("ConnectionString");
            cSAttribute.Value = this.ConnectionString;
            docElem.Attributes.Append(cSAttribute);

            if (!string.IsNullOrEmpty(_sharepointPassword))
            {
                docElem.AppendChild(
                    PropertyPersister.CreateSensitiveElement(doc, "Sharepoint_Password", this._sharepointPassword));
            }

            if (!string.IsNullOrEmpty(_proxyPassword))
            {
                docElem.AppendChild(
                    PropertyPersister.CreateSensitiveElement(doc, "Proxy_Password", this._proxyPassword));
            }
        }

        /// <summary>
        /// Clearing the cache makes the next AcquireConnection build a fresh connection from the
        /// current fields, which is how proxy or deployment changes take effect.
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            _sharePointConnection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// The transaction argument is not used. Proxy fields are copied only when UseProxy is
        /// true; otherwise the new connection keeps its own proxy defaults. Any exception is
        /// reported as information rather than as an error, and the method returns null.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            try
            {
                if (_sharePointConnection == null)
                {
                    _sharePointConnection = new Sharepoint.SharePointConnection();
                    _sharePointConnection.ServerUserName = _sharepointUser;
                    _sharePointConnection.ServerPassword = _sharepointPassword;
                    _sharePointConnection.ServerTimeout = _sharepointTimeout;
                    _sharePointConnection.ServerURL = _sharepointUrl;
                    _sharePointConnection.DeploymentType = DeploymentType;
                    //we need to use a proxy
                    if (_useProxy)
                    {
                        _sharePointConnection.UseProxy = true;
                        _sharePointConnection.ProxyServer = _proxyHost;
                        _sharePointConnection.ProxyPassword = _proxyPassword;
                        _sharePointConnection.ProxyPort = _proxyPort;
                        _sharePointConnection.ProxyUserName = _proxyUser;
                    }
                }
                return _sharePointConnection;
            }
            catch (System.Exception Ex)
            {
                if (_infoEvents != null)
                {
                    bool fireAgain = false;
                    _infoEvents.FireInformation(0, "Error occurred during connection", Ex.ToString(), "", 0, ref fireAgain);
                }
            }

            return null;
        }

        /// <summary>
        /// The getter rebuilds the string from the current properties each time, so it reflects
        /// later property changes rather than the value last assigned. The setter also stores the
        /// raw string in the base class before parsing it.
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
                InflateFromConnectionString(value);
            }
        }

        /// <summary>
        /// Reads each setting in turn inside one try, so a bad value stops the rest. For example,
        /// ProxyPort=abc makes Convert.ToInt32 throw, so ProxyUserName, both passwords and
        /// DeploymentType keep their old values. The error is reported only if _infoEvents is set.
        /// </summary>
        private void InflateFromConnectionString(string connection)
        {
            try
            {
                if (!string.IsNullOrEmpty(connection))
                {
                    //Read all our properties from the string

                    //Inflate our Sharepoint properties
                    Timeout = System.Convert.ToInt32(
                        PropertyPersister.GetValueFromConnectionString<int>(connection, "Timeout", 60));

                    Username = PropertyPersister.GetValueFromConnectionString(connection, "Username", "");

                    //Proxy properties
                    UseProxy = System.Convert.ToBoolean(
                        PropertyPersister.GetValueFromConnectionString<bool>(connection, "UseProxy", false));
                    ProxyHost = PropertyPersister.GetValueFromConnectionString(connection, "ProxyHost", "");
                    ServerURL = PropertyPersister.GetValueFromConnectionString(connection, "ServerURL", "");
                    // A blank port leaves the previous ProxyPort in place instead of resetting it
                    // to zero.
                    if (PropertyPersister.GetValueFromConnectionString(connection, "ProxyPort", "").Trim().Length > 0)
                        ProxyPort = System.Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connection, "ProxyPort", ""));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(connection, "ProxyUserName", "");

                    //Injected values
                    if (PropertyPersister.GetValueFromConnectionString(connection, "Sharepoint_Password", "").Trim().Length > 0)
                    {
                        // Passwords are overwritten only when a non-blank value is present, so a
                        // connection string without them keeps the passwords loaded earlier.
                        _sharepointPassword = PropertyPersister.GetValueFromConnectionString(connection, "Sharepoint_Password", "");
                    }

                    //Injected values
                    if (PropertyPersister.GetValueFromConnectionString(connection, "Proxy_Password", "").Trim().Length > 0)
                    {
                        _proxyPassword =
                            PropertyPersister.GetValueFromConnectionString(connection, "Proxy_Password", "");
                    }

                    //Get the Sharepoint setting
                    if (PropertyPersister.GetValueFromConnectionString(connection, "DeploymentType", "").Trim().Length > 0)
                    {
                        // The Unknown fallback is never used, because blank values are filtered
                        // out above. A value such as 2 is cast straight to the enum, so a number
                        // with no named member is stored as it is.
                        var deploy = System.Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connection, "DeploymentType", "" + (int)SharePointConnection.SharepointDeploymentType.Unknown));
                        this.DeploymentType = (SharePointConnection.SharepointDeploymentType)deploy;
                    }
                }
            }
            catch (System.Exception Ex)
            {
                if (_infoEvents != null)
                {
                    bool fireAgain = false;
                    _infoEvents.FireInformation(0, "Error occurred during validation!", Ex.ToString(), "", 0, ref fireAgain);
                }
            }
        }

        /// <summary>
        /// An empty server URL, or an enabled proxy with no host, fires an error and returns
        /// Canceled; otherwise the base validation decides.
        /// </summary>
        public override Microsoft.SqlServer.Dts.Runtime.DTSExecResult Validate(Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents infoEvents)
        {

            if (this._sharepointUrl.Length == 0)
            {
                infoEvents.FireError(0, "SharedDocumentsTF Connection manager",
                                                   "Server URL is empty.", "", 0);
                return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Canceled;
            }

            if (this._useProxy)
            {
                if (this._proxyHost.Length == 0)
                {
                    infoEvents.FireError(0, "SharedDocumentsTF Connection manager",
                                                       "Proxy server is empty. Proxy will be disabled.", "", 0);
                    return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Canceled;
                }
            }

            return base.Validate(infoEvents);
        }

        /// <summary>
        /// The setter also pushes the value into a cached connection, so it applies without
        /// reacquiring.
        /// </summary>
        [TaskPropertyAttribute]
        public string Username
        {
            get { return _sharepointUser; }
            set
            {
                _sharepointUser = value;
                if (_sharePointConnection != null)
                    _sharePointConnection.ServerUserName = value;
            }
        }

        /// <summary>
        /// Like Username, this setter updates a cached connection immediately.
        /// </summary>
        [TaskPropertyAttribute]
        public string ServerURL
        {
            get { return _sharepointUrl; }
            set
            {
                _sharepointUrl = value;
                if (_sharePointConnection != null)
                    _sharePointConnection.ServerURL = value;
            }
        }

        /// <summary>
        /// Write-only, so the value is not readable as a property; GetPassword returns it to code
        /// that needs it, and the setter also updates a cached connection.
        /// </summary>
        [System.ComponentModel.PasswordPropertyText(true)]
        public string Password
        {
            set
            {
                _sharepointPassword = value;
                if (_sharePointConnection != null)
                    _sharePointConnection.ServerPassword = value;
            }
        }

        public string GetPassword()
        {
            return _sharepointPassword;
        }

        /// <summary>
        /// Updates a cached connection immediately, like the other server settings.
        /// </summary>
        [TaskPropertyAttribute]
        public int Timeout
        {
            get { return _sharepointTimeout; }
            set
            {
                _sharepointTimeout = value;
                if (_sharePointConnection != null)
                    _sharePointConnection.ServerTimeout = value;
            }
        }

        /// <summary>
        /// Unlike the server settings, the proxy setters only change the field; a cached connection
        /// sees the change only after ReleaseConnection.
        /// </summary>
        [TaskPropertyAttribute]
        public bool UseProxy
        {
            get { return _useProxy; }
            set { _useProxy = value; }
        }

        [TaskPropertyAttribute]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        [TaskPropertyAttribute]
        public string ProxyUserName
        {
            get { return _proxyUser; }
            set { _proxyUser = value; }
        }

        /// <summary>
        /// Write-only like Password; read it through GetProxyPassword.
        /// </summary>
        [System.ComponentModel.PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        [TaskPropertyAttribute]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        /// <summary>
        /// InflateFromConnectionString sets this from an integer, and AcquireConnection copies it
        /// only when it builds a new connection.
        /// </summary>
        [TaskPropertyAttribute]
        public SharePointConnection.SharepointDeploymentType DeploymentType
        {
            get { return deploymentType; }
            set { deploymentType = value; }
        }
    }
}
