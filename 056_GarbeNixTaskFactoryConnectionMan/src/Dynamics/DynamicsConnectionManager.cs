using System;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
using GarbeNix.Common;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Class to manage the connection to Dynamics CRM
    /// </summary>
    [DtsConnection(
        ConnectionType = "DynamicsCrmConnectionManager",
        DisplayName = "TF Dynamics CRM Connection Manager",
        Description = "Connection manager for Task Factory Dynamics CRM Components",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI.DynamicsConnectionManagerUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(DynamicsConnectionManager),
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")
    ]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DynamicsConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        private DynamicsConnection _connection;
        private string _serverPassword = string.Empty;
        private string _proxyPassword = string.Empty;

        /// <summary>
        /// Build a new connection manager
        /// </summary>
        public DynamicsConnectionManager()
        {

            // Defaults apply until a connection string is loaded; ServerTimeout starts at 60,
            // matching the fallback used when parsing.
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

        /// <summary>
        /// Build a connection to Dynamics
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            DynamicsConnection conn = _connection;

            // A cached connection is returned only when reuse is on; otherwise every call builds a
            // new connection and replaces the cache with it.
            if (_connection != null && ReuseSameConnection)
                return conn;

            conn = new DynamicsConnection();

            conn.ServerHost = ServerHost;
            conn.ServerPassword = GetServerPassword();
            conn.ServerTimeout = ServerTimeout;
            conn.ServerType = ServerType;
            conn.ServerUser = ServerUser;
            conn.OrganizationName = OrganizationName;
            conn.CRMVersion = CRMVersion;
            conn.ReuseSameConnection = ReuseSameConnection;

            // Proxy settings are copied only when UseProxy is set, so stored proxy values never
            // reach the connection otherwise.
            if (UseProxy)
            {
                conn.ProxyHost = ProxyHost;
                conn.ProxyPassword = GetProxyPassword();
                conn.ProxyPort = ProxyPort;
                conn.ProxyUser = ProxyUser;
            }

            _connection = conn;

            return conn;
        }

        /// <summary>
        /// Gets a password based element
        /// </summary>
        /// <param name="rootElement">Root Element of the XML Document</param>
        /// <param name="elementName">Name of the element whose password must be retrived</param>
        private string GetPasswordBasedElement(XmlElement rootElement, string elementName)
        {
            string returnString = string.Empty;
            // The element is first looked up without a namespace, then under the Dts namespace
            // with the "pw" prefix; if neither is found the result is empty and the key is left
            // out.
            XmlNode passwordNode = rootElement.SelectSingleNode(elementName);
            if (passwordNode != null)
                returnString = string.Format("{0}={1};", elementName, passwordNode.InnerText);
            else
            {
                XmlNamespaceManager nsManager = new XmlNamespaceManager(rootElement.OwnerDocument.NameTable);
                nsManager.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts");
                passwordNode = rootElement.SelectSingleNode(string.Format("pw:{0}", elementName), nsManager);
                if (passwordNode != null)
                    returnString = string.Format("{0}={1};", elementName, passwordNode.InnerText);
            }

            return returnString;
        }

        private string GetRawPasswordElement(XmlElement rootElement, string elementName)
        {
            XmlNode passwordNode = rootElement.SelectSingleNode(elementName);
            if (passwordNode == null)
            {
                XmlNamespaceManager nsManager = new XmlNamespaceManager(rootElement.OwnerDocument.NameTable);
                nsManager.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts");
                passwordNode = rootElement.SelectSingleNode(string.Format("pw:{0}", elementName), nsManager);
            }
            return passwordNode != null ? passwordNode.InnerText : string.Empty;
        }

        /// <summary>
        /// Load the connection manager from an XML Node. This will be used to save the connection that is being passed in from the task.
        /// </summary>
        /// <param name="rootElement">The Xml Element to load from.</param>
        /// <param name="events">An events object that can be used to fire events in the designer.</param>
        public void LoadFromXML(XmlElement rootElement, IDTSInfoEvents events)
        {
            // Only an element named exactly DynamicsConnectionManager is accepted; any other root
            // throws before anything is read.
            if (rootElement.Name != "DynamicsConnectionManager")
                throw new Exception("Could not load Dynamics Crm Connection Manager. Invalid root node found");

            // The two password elements are appended as "Name=value;" pairs so the
            // ConnectionString setter parses them with the other keys; the passwords are then
            // taken as written in their own elements.
            string connString = rootElement.GetAttribute("ConnectionString", String.Empty);

            connString += GetPasswordBasedElement(rootElement, "ServerPassword");

            connString += GetPasswordBasedElement(rootElement, "ProxyPassword");

            this.ConnectionString = connString;

            string serverPassword = GetRawPasswordElement(rootElement, "ServerPassword");
            if (serverPassword.Trim().Length > 0)
                this._serverPassword = serverPassword;
            string proxyPassword = GetRawPasswordElement(rootElement, "ProxyPassword");
            if (proxyPassword.Trim().Length > 0)
                this._proxyPassword = proxyPassword;
        }

        /// <summary>
        /// Release a connection from wherever it was being consumed.
        /// </summary>
        /// <param name="connection">The connection to release</param>
        public override void ReleaseConnection(object connection)
        {

            if (connection == null)
            {

                // A null argument means the cached connection is the one to release; if there is
                // none, or it is not connected, there is nothing to close.
                if (this._connection == null || !this._connection.IsConnected())
                {
                    return;
                }

                // The cached connection's own reuse flag is cleared for the Close call and then
                // restored in the finally block, so a Close that throws still leaves the flag as
                // it was.
                bool oldReuse = _connection.ReuseSameConnection;

                _connection.ReuseSameConnection = false;

                try
                {
                    _connection.Close();
                }
                finally
                {
                    _connection.ReuseSameConnection = oldReuse;
                }

            }
            else
            {
                ((DynamicsConnection)connection).Close();
            }
        }

        /// <summary>
        /// Gets/Sets the ConnectionString Property of the Connection Manager
        /// </summary>
        public override string ConnectionString
        {
            // The getter serializes the current properties and does not read
            // base.ConnectionString, so passwords held only in the private fields are not part of
            // what it returns.
            get { return (string)PropertyPersister.PersistObjectToConnectionString(this); }
            set
            {
                // The base value is stored before the properties are parsed from it, so a parse
                // failure still leaves the base string changed.
                base.ConnectionString = value;
                HydrateObjectWithConnectionString(value);
            }
        }

        /// <summary>
        /// Fill values from the connection string
        /// </summary>
        private void HydrateObjectWithConnectionString(string value)
        {
            try
            {

                // A null or empty string changes no property, so defaults from the constructor
                // survive.
                if (string.IsNullOrEmpty(value))
                    return;

                OrganizationName = PropertyPersister.GetValueFromConnectionString(value, "OrganizationName", string.Empty);

                ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", string.Empty);
                ProxyUser = PropertyPersister.GetValueFromConnectionString(value, "ProxyUser", string.Empty);
                // A missing CRMVersion falls back to the integer 3, cast to the enum.
                CRMVersion = (DynamicsConnection.VersionEnum)PropertyPersister.GetValueFromConnectionString<int>(value, "CRMVersion", 3);

                // ProxyPort is parsed only when a non-blank value is present, so an absent or
                // blank key keeps the current port.
                if (PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", string.Empty).Trim().Length > 0)
                {
                    ProxyPort = PropertyPersister.GetValueFromConnectionString<int>(value, "ProxyPort", 0);
                }

                // A blank or missing password in the string never clears a password already held;
                // the same rule applies to ServerPassword below.
                if (PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", string.Empty).Trim().Length > 0)
                {
                    this._proxyPassword = PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", string.Empty);
                }

                ReuseSameConnection = PropertyPersister.GetValueFromConnectionString<bool>(value, "ReuseSameConnection", false);
                ServerHost = PropertyPersister.GetValueFromConnectionString(value, "ServerHost", string.Empty);

                if (PropertyPersister.GetValueFromConnectionString(value, "ServerPassword", string.Empty).Trim().Length > 0)
                {
                    this._serverPassword = PropertyPersister.GetValueFromConnectionString(value, "ServerPassword", string.Empty);
                }

                ServerTimeout = PropertyPersister.GetValueFromConnectionString<int>(value, "ServerTimeout", 60);
                ServerType = (DynamicsConnection.ServerTypeEnum)PropertyPersister.GetValueFromConnectionString<int>(value, "ServerType", 0);
                ServerUser = PropertyPersister.GetValueFromConnectionString(value, "ServerUser", string.Empty);
                UseConnectionSharing = PropertyPersister.GetValueFromConnectionString<bool>(value, "UseConnectionSharing", false);
                UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString<bool>(value, "UseProxy", false));
            }
            catch (Exception)
            {
                throw;
            }
        }

        // Properties below were added to allow for persisting connection manager properties...

        /// <summary>
        /// Whether the proxy settings are used
        /// </summary>
        [TaskProperty]
        public bool UseProxy { get; set; }

        /// <summary>
        /// Whether the connection is shared
        /// </summary>
        [TaskProperty]
        public bool UseConnectionSharing { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public DynamicsConnection.ServerTypeEnum ServerType { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public DynamicsConnection.VersionEnum CRMVersion { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public string OrganizationName { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public string ProxyHost { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        public string GetProxyPassword()
        {
            return this._proxyPassword;
        }

        /// <summary>
        /// The password can be set but has no getter; GetProxyPassword reads it, so a property grid
        /// can write it without showing it.
        /// </summary>
        [System.ComponentModel.PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { this._proxyPassword = value; }
        }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public int ProxyPort { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public string ProxyUser { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public bool ReuseSameConnection { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public string ServerHost { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        public string GetServerPassword()
        {
            return this._serverPassword;
        }

        /// <summary>
        /// The password can be set but has no getter; GetServerPassword reads it.
        /// </summary>
        [System.ComponentModel.PasswordPropertyText(true)]
        public string ServerPassword
        {
            set { this._serverPassword = value; }
        }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public int ServerTimeout { get; set; }

        /// <summary>
        /// Generated properties which allow users to specify options for this connection manager instance 
        /// </summary>
        [TaskProperty]
        public string ServerUser { get; set; }

        ///<inheritdoc/>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents events)
        {
            XmlElement entryPointElement;

            // The root element is appended straight to the document, so the document passed in
            // must not already have a root element.
            entryPointElement = doc.CreateElement(string.Empty, "DynamicsConnectionManager", string.Empty);
            doc.AppendChild(entryPointElement);

            // Persist the connection-string attribute
            var connectionStringAttribute = doc.CreateAttribute("ConnectionString");
            connectionStringAttribute.Value = ConnectionString;
            entryPointElement.Attributes.Append(connectionStringAttribute);

            // Passwords are written as separate sensitive elements instead of inside the
            // connection-string attribute; empty passwords are not written at all.
            if (!string.IsNullOrEmpty(this._serverPassword))
            {
                entryPointElement.AppendChild(
                    PropertyPersister.CreateSensitiveElement(doc, "ServerPassword", this._serverPassword));
            }

            if (!string.IsNullOrEmpty(this._proxyPassword))
            {
                entryPointElement.AppendChild(
                    PropertyPersister.CreateSensitiveElement(doc, "ProxyPassword", this._proxyPassword));
            }
        }
    }
}
