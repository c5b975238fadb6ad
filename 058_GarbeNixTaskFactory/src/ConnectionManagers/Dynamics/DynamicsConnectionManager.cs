/*
 * Holds the settings for a Dynamics CRM connection, builds DynamicsConnection objects from them,
 * and saves and restores them as package XML. The ConnectionString getter produces the
 * non-password settings as one string through PropertyPersister, and the setter parses such a
 * string back into the properties. The two passwords are kept apart in fields behind write-only
 * properties. SaveToXML writes them as separate sensitive elements, and LoadFromXML appends them
 * to the connection string and then reads them again as raw text. AcquireConnection copies the
 * current settings onto a new connection and caches it in _currentConnection, which
 * ReleaseConnection closes when called with null.
 */
using Microsoft.SqlServer.Dts.Runtime;
using System;
using System.ComponentModel;
using System.Xml;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    [DtsConnection(ConnectionType = "DynamicsCrmConnectionManager",
    DisplayName = "TF Dynamics CRM Connection Manager",
    Description = "Connection manager for Task Factory Dynamics CRM Components",
    ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
    UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI.DynamicsConnectionManagerUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
    LocalizationType = typeof(DynamicsConnectionManager))]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public partial class DynamicsConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        #region Private Members

        /// <summary>
        /// Last connection AcquireConnection built; it is handed out again only while
        /// ReuseSameConnection is true, and ReleaseConnection(null) closes it.
        /// </summary>
        DynamicsConnection _currentConnection;
        bool _useProxy;
        bool _useConnectionSharing;
        DynamicsConnection.ServerTypeEnum _serverType;
        DynamicsConnection.VersionEnum _crmVersion;
        string _organizationName;
        string _proxyHost;
        /// <summary>
        /// Both password fields start empty rather than null, so SaveToXML skips them and
        /// AcquireConnection passes an empty string until a password is set.
        /// </summary>
        string _proxyPassword = string.Empty;
        int _proxyPort;
        string _proxyUser;
        bool _reuseSameConnection;
        string _serverHost;
        string _serverPassword = string.Empty;
        int _serverTimeout;
        string _serverUser;

        /// <summary>
        /// Sets the starting values; UseProxy and UseConnectionSharing are not set here and stay
        /// false. When CRMVersion is missing from a non-empty string, SetValuesFromConnectionString
        /// falls back to Crm2013, not the Crm2015 chosen here.
        /// </summary>
        public DynamicsConnectionManager()
        {
            CRMVersion = DynamicsConnection.VersionEnum.Crm2015;
            OrganizationName = string.Empty;
            ProxyHost = string.Empty;
            ProxyPassword = string.Empty;
            ProxyPort = 0;
            ProxyUser = string.Empty;
            ReuseSameConnection = false;
            ServerHost = string.Empty;
            ServerTimeout = 60;
            ServerType = DynamicsConnection.ServerTypeEnum.Premise;
            ServerUser = string.Empty;
        }

        #endregion

        #region ConnectionManagerBase Implementation

        /// <summary>
        /// Returns the cached connection only when one exists and ReuseSameConnection is true.
        /// Otherwise it builds a new DynamicsConnection from the current property values and stores
        /// it as the cached one in place of any earlier reference. The txn argument is not used.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            //check if connection is available
            DynamicsConnection currentConnection = _currentConnection;
            if (_currentConnection != null)
            {
                if (ReuseSameConnection)
                {
                    return currentConnection;
                }
            }

            // Settings are read at this moment, so property changes made after a connection is
            // built reach only connections built later.
            currentConnection = new DynamicsConnection();
            currentConnection.ServerHost = ServerHost;
            currentConnection.ServerPassword = GetServerPassword();
            currentConnection.ServerTimeout = ServerTimeout;
            currentConnection.ServerType = ServerType;
            currentConnection.ServerUser = ServerUser;
            currentConnection.OrganizationName = OrganizationName;
            currentConnection.CRMVersion = CRMVersion;

            // Proxy values are copied only when UseProxy is true; otherwise this method leaves the
            // new connection's proxy members unset.
            if (UseProxy)
            {
                currentConnection.ProxyHost = ProxyHost;
                currentConnection.ProxyPassword = GetProxyPassword();
                currentConnection.ProxyPort = ProxyPort;
                currentConnection.ProxyUser = ProxyUser;
            }

            _currentConnection = currentConnection;
            return currentConnection;
        }

        /// <summary>
        /// Returns a connection string fragment such as ServerPassword=abc; for a plain child
        /// element or a DTS:Property element with that name, or an empty string when neither
        /// exists.
        /// </summary>
        private string LoadValue(XmlElement rootElement, string childName)
        {
            string xpathConnectionString = string.Empty;
            XmlNode childNode = rootElement.SelectSingleNode(childName);

            if (childNode != null)
            {
                // The inner text is added as it is (the connection string parser keeps quotes), so
                // a value containing a semicolon would change how the fragment parses; LoadFromXML
                // therefore takes the passwords again through LoadRawValue.
                xpathConnectionString = string.Format("{0}={1};", childName, childNode.InnerText);
            }
            else
            {
                // Second lookup under the DTS namespace, which a plain name lookup would not match:
                // the sensitive element SaveToXML writes, or the property form.
                XmlNamespaceManager nsMgr = new XmlNamespaceManager(rootElement.OwnerDocument.NameTable);
                nsMgr.AddNamespace("DTS", Constants.DTSNamespace);
                childNode = rootElement.SelectSingleNode(string.Format(@"DTS:{0} | DTS:Property[@DTS:Name=""{0}""]", childName), nsMgr);
                if (childNode != null)
                {
                    xpathConnectionString = string.Format("{0}={1};", childName, childNode.InnerText);
                }
            }
            return xpathConnectionString;
        }

        /// <summary>
        /// Runs the same two lookups as LoadValue but returns the element's inner text itself, with
        /// no key=value wrapping, or an empty string when neither form exists. LoadFromXML uses it
        /// so a password keeps its characters exactly.
        /// </summary>
        private string LoadRawValue(XmlElement rootElement, string childName)
        {
            XmlNode childNode = rootElement.SelectSingleNode(childName);
            if (childNode == null)
            {
                XmlNamespaceManager nsMgr = new XmlNamespaceManager(rootElement.OwnerDocument.NameTable);
                nsMgr.AddNamespace("DTS", Constants.DTSNamespace);
                childNode = rootElement.SelectSingleNode(string.Format(@"DTS:{0} | DTS:Property[@DTS:Name=""{0}""]", childName), nsMgr);
            }
            return childNode != null ? childNode.InnerText : string.Empty;
        }



        /// <summary>
        /// Restores the manager from the element SaveToXML writes. Example: the attribute
        /// ServerHost=crm; plus an element ServerPassword holding abc gives
        /// ServerHost=crm;ServerPassword=abc; before parsing.
        /// </summary>
        public void LoadFromXML(XmlElement rootElement, IDTSInfoEvents events)
        {
            // Throws when handed any element other than the connection node, before any setting
            // changes.
            if (rootElement.Name != ConnectionNode)
            {
                throw new Exception("Connection node not found");
            }

            // GetAttribute returns an empty string when the attribute is missing, so the string
            // can then consist of password fragments alone.
            string connectionString = rootElement.GetAttribute("CONNECTIONSTRING", string.Empty);

            connectionString += LoadValue(rootElement, "ServerPassword");
            connectionString += LoadValue(rootElement, "ProxyPassword");

            // Assigning through the property runs SetValuesFromConnectionString, which fills every
            // setting; the passwords are then taken as written in their own elements.
            ConnectionString = connectionString;

            // A missing or blank element gives empty text after Trim, which leaves the password
            // from the parsed string in place.
            string serverPassword = LoadRawValue(rootElement, "ServerPassword");
            if (serverPassword.Trim().Length > 0)
                _serverPassword = serverPassword;
            string proxyPassword = LoadRawValue(rootElement, "ProxyPassword");
            if (proxyPassword.Trim().Length > 0)
                _proxyPassword = proxyPassword;
        }

        /// <summary>
        /// A passed-in connection is closed directly and the cache is left as it is. With null, the
        /// cached connection is closed only if it exists and reports being connected; otherwise
        /// nothing happens.
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            if (connection != null)
            {
                ((DynamicsConnection)connection).Close();
            }
            else
            {
                if (_currentConnection == null || !_currentConnection.IsConnected())
                {
                    return;
                }

                // The cached connection's own ReuseSameConnection flag is cleared only for the
                // Close call; finally restores the saved value even when Close throws, so the
                // object keeps its flag afterwards.
                bool reuseSameConnection = _currentConnection.ReuseSameConnection;
                _currentConnection.ReuseSameConnection = false;
                try
                {
                    _currentConnection.Close();
                }
                finally
                {
                    _currentConnection.ReuseSameConnection = reuseSameConnection;
                }
            }
        }

        #endregion

        #region Connection String Parsing Functions

        /// <summary>
        /// Reading rebuilds the string from the current properties each time, so it reflects later
        /// property changes rather than the last value assigned.
        /// </summary>
        public override string ConnectionString//from ManagerBase
        {
            get
            {
                return (string)PropertyPersister.PersistObjectToConnectionString(this);
            }
            set
            {
                // The base stores the raw value first, then the properties are filled from it; an
                // empty or null value changes no property.
                base.ConnectionString = value;//from ManagerBase
                SetValuesFromConnectionString(value);

                
            }
        }
        /// <summary>
        /// Keys missing from a non-empty string reset most settings to defaults, but ProxyPort and
        /// both passwords change only when their key holds non-blank text. Example: parsing
        /// ServerHost=crm; sets ServerHost to crm, ServerTimeout to 60, ServerType to Premise,
        /// CRMVersion to Crm2013, ProxyHost to empty and ReuseSameConnection to false, while an
        /// earlier ProxyPort of 8080 stays.
        /// </summary>
        private void SetValuesFromConnectionString(string connectionString)
        {
            try
            {

                if (string.IsNullOrEmpty(connectionString))
                {
                    return;
                }


                OrganizationName = PropertyPersister.GetValueFromConnectionString(connectionString, "OrganizationName", string.Empty);
                
                ProxyHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyHost", string.Empty);
                ProxyUser = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyUser", string.Empty);
                CRMVersion = (DynamicsConnection.VersionEnum)PropertyPersister.GetValueFromConnectionString<int>(connectionString, "CRMVersion", (int)DynamicsConnection.VersionEnum.Crm2013);

                // The string lookup tests for presence first, so a missing or blank ProxyPort
                // keeps the earlier port instead of resetting it to 0.
                if (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPort", string.Empty).Trim().Length > 0)
                    ProxyPort = PropertyPersister.GetValueFromConnectionString<int>(connectionString, "ProxyPort", 0);

                // A blank or missing value never clears a stored password; the same rule applies
                // to ServerPassword below.
                if (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", string.Empty).Trim().Length > 0)
                    _proxyPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", string.Empty);
                
                ReuseSameConnection = PropertyPersister.GetValueFromConnectionString<bool>(connectionString, "ReuseSameConnection", false);
                ServerHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerHost", string.Empty);

                if (PropertyPersister.GetValueFromConnectionString(connectionString, "ServerPassword", string.Empty).Trim().Length > 0)
                    _serverPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerPassword", string.Empty);

                // A missing ServerTimeout resets the timeout to 60, the constructor's value.
                ServerTimeout = PropertyPersister.GetValueFromConnectionString<int>(connectionString, "ServerTimeout", 60);
                ServerType = (DynamicsConnection.ServerTypeEnum)PropertyPersister.GetValueFromConnectionString<int>(connectionString, "ServerType", (int)DynamicsConnection.ServerTypeEnum.Premise);
                ServerUser = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerUser", string.Empty);
                UseConnectionSharing = PropertyPersister.GetValueFromConnectionString<bool>(connectionString, "UseConnectionSharing", false);
                UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString<bool>(connectionString, "UseProxy", false));
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion
        #region Persist support

        /// <summary>
        /// Writes a single element holding the connection string attribute and appends it straight
        /// to doc. XmlDocument allows only one root element, so doc must not already have one.
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents events)
        {
            XmlElement connectionElement = doc.CreateElement(string.Empty, ConnectionNode, string.Empty);
            doc.AppendChild(connectionElement);

            XmlAttribute connectionStringAttribute = doc.CreateAttribute(ConnectionStringAttribute);
            connectionStringAttribute.Value = ConnectionString;
            connectionElement.Attributes.Append(connectionStringAttribute);
            // Each password element is added only when its password is non-empty; when it is
            // absent, LoadFromXML keeps the parsed or default value.
            if (!string.IsNullOrEmpty(_serverPassword))

                connectionElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "ServerPassword", _serverPassword));
            if (!string.IsNullOrEmpty(_proxyPassword))
            {
                connectionElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "ProxyPassword", _proxyPassword));
            }



        }
        #endregion


        #region Properties

        [TaskProperty()]
        public bool UseProxy
        {
            get { return _useProxy; }
            set { _useProxy = value; }
        }

        [TaskProperty()]
        public bool UseConnectionSharing
        {
            get { return _useConnectionSharing; }
            set { _useConnectionSharing = value; }
        }

        [TaskProperty()]
        public DynamicsConnection.ServerTypeEnum ServerType
        {
            get { return _serverType; }
            set { _serverType = value; }
        }

        [TaskProperty()]
        public DynamicsConnection.VersionEnum CRMVersion
        {
            get { return _crmVersion; }
            set { _crmVersion = value; }
        }

        [TaskProperty()]
        public string OrganizationName
        {
            get { return _organizationName; }
            set { _organizationName = value; }
        }

        [TaskProperty()]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        /// <summary>
        /// Passwords are read only through these methods; the matching properties have setters
        /// alone and no TaskProperty attribute.
        /// </summary>
        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        [TaskProperty()]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        [TaskProperty()]
        public string ProxyUser
        {
            get { return _proxyUser; }
            set { _proxyUser = value; }
        }

        [TaskProperty()]
        public bool ReuseSameConnection
        {
            get { return _reuseSameConnection; }
            set { _reuseSameConnection = value; }
        }

        [TaskProperty()]
        public string ServerHost
        {
            get { return _serverHost; }
            set { _serverHost = value; }
        }

        public string GetServerPassword()
        {
            return _serverPassword;
        }

        [PasswordPropertyText(true)]
        public string ServerPassword
        {
            set { _serverPassword = value; }
        }

        [TaskProperty()]
        public int ServerTimeout
        {
            get { return _serverTimeout; }
            set { _serverTimeout = value; }
        }

        [TaskProperty()]
        public string ServerUser
        {
            get { return _serverUser; }
            set { _serverUser = value; }
        }

       

        #endregion


    }



}
