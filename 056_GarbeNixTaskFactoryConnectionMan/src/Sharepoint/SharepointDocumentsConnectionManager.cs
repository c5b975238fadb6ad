using System;
using System.Xml;
using System.ComponentModel;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.ConnectionManagers.CopyService;
using GarbeNix.TaskFactory.ConnectionManagers.ListsService;
using GarbeNix.TaskFactory.ConnectionManagers.ViewsService;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.ConnectionManagers.Common;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    /// <summary>
    /// The Sharepoint Documents connection manager is used to create a connection that can be used by any of the custom task in the SharePoint task list.
    /// </summary>
    [DtsConnection(
    ConnectionType = "SharePointDocumentsTF",
        DisplayName = "TF Sharepoint Documents Connection Manager",
        Description = "Connection manager for Sharepoint Documents",
        LocalizationType = typeof(SharepointDocumentsConnectionManager),
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.SharepointDocuments.SharepointDocumentsConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SharepointDocumentsConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        private string mProxyHost = string.Empty;
        private string mProxyUserName = string.Empty;
        private string mProxyPassword = string.Empty;
        private string mUserName = string.Empty;
        private string mServerURL = string.Empty;
        private string mPassword = string.Empty;
        /// <summary>
        /// Sixty is the default, and hydration also falls back to 60 when the connection string has
        /// no Timeout.
        /// </summary>
        private int mTimeout = 60;

        private IDTSInfoEvents mEvents;
        private SharePointConnection mConnection;
        private bool mUseProxy;
        private int mProxyPort;

        /// <summary>
        /// The load from XML is used to load the connection manager from a DTSX file.
        /// </summary>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                mEvents = infoEvents;
                string nodeName = this.GetType().Name;
                if (node.Name != nodeName)
                {
                    throw new Exception("Persisted element is not of type " + nodeName);
                }

                // The connection string is applied first; the passwords read afterwards from child
                // elements then take precedence over any values it holds.
                string connectionString = node.GetAttribute("ConnectionString", "");
                if (!string.IsNullOrEmpty(connectionString))
                {
                    ConnectionString = connectionString;
                }

                foreach (XmlNode child in node.ChildNodes)
                {
                    // Passwords are stored as separate sensitive child elements, not inside the
                    // connection string attribute.
                    if (child.Name == "Password")
                    {
                        mPassword = child.InnerText;
                    }

                    if (child.Name == "ProxyPassword")
                    {
                        mProxyPassword = child.InnerText;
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

            // Empty passwords are not written, and a later load then keeps the current field
            // value.
            if (!string.IsNullOrEmpty(mPassword))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "Password", mPassword));
            }

            if (!string.IsNullOrEmpty(mProxyPassword))
            {
                connection.AppendChild(PropertyPersister.CreateSensitiveElement(doc, "ProxyPassword", mProxyPassword));
            }
        }

        /// <summary>
        /// The release connection is used to release the current connection to SharePoint.
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            // Dropping the cached connection makes the next AcquireConnection build a new one from
            // the current settings.
            mConnection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// The acquire connection is used to establish a connection to SharePoint.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            try
            {
                // Only the first call copies the settings; later calls return the same object
                // until it is released.
                if (mConnection == null)
                {
                    mConnection = new SharePointConnection();
                    mConnection.ServerUserName = mUserName;
                    mConnection.ServerPassword = mPassword;
                    mConnection.ServerTimeout = mTimeout;
                    mConnection.ServerURL = mServerURL;
                    mConnection.DeploymentType = DeploymentType;

                    // When no proxy is used, the proxy fields are never copied to the connection.
                    if (mUseProxy)
                    {
                        mConnection.UseProxy = true;
                        mConnection.ProxyServer = mProxyHost;
                        mConnection.ProxyPassword = mProxyPassword;
                        mConnection.ProxyPort = mProxyPort;
                        mConnection.ProxyUserName = mProxyUserName;
                    }

                }

                return mConnection;
            }
            catch (Exception ex)
            {
                // Errors are reported as information, not as errors, and the caller then receives
                // null.
                if (mEvents != null)
                {
                    bool fireAgain = false;
                    mEvents.FireInformation(0, "AcquireConnection", ex.ToString(), "", 0, ref fireAgain);
                }
            }

            return null;
        }

        /// <summary>
        /// the connection string is used returns the String for all the properties of the connection manager.
        /// </summary>
        public override string ConnectionString
        {
            get
            {
                // Built from the object's current properties, so reading the string back may
                // differ from what was set.
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                // The base value is stored before hydration, so it is kept even when parsing fails
                // partway.
                base.ConnectionString = value;
                HydrateObjectWithConnectionString(value);
            }
        }

        /// <summary>
        /// Any parse failure stops at that point; properties after the failing one keep their
        /// previous values.
        /// </summary>
        private void HydrateObjectWithConnectionString(string value)
        {
            try
            {
                if (!string.IsNullOrEmpty(value))
                {
                    Timeout = Convert.ToInt32(
                      PropertyPersister.GetValueFromConnectionString(value, "Timeout", 60));
                    Username =
                      PropertyPersister.GetValueFromConnectionString(value, "Username", "");
                    UseProxy =
                      Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "UseProxy", false));
                    ProxyHost =
                      PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "");
                    ServerURL =
                     PropertyPersister.GetValueFromConnectionString(value, "ServerURL", "");
                    // A blank ProxyPort leaves the current port unchanged instead of failing the
                    // conversion.
                    if (PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "").Trim().Length > 0)
                    {
                        ProxyPort =
                       Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""));
                    }
                    ProxyUserName =
                      PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "");

                    // A blank password in the string does not wipe a password already held.
                    if (PropertyPersister.GetValueFromConnectionString(value, "Password", "").Trim().Length > 0)
                    {
                        mPassword =
                          PropertyPersister.GetValueFromConnectionString(value, "Password", "");
                    }

                    if (PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "").Trim().Length > 0)
                    {
                        mProxyPassword =
                       PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "");
                    }

                    if (PropertyPersister.GetValueFromConnectionString(value, "DeploymentType", "").Trim().Length > 0)
                    {
                        // The stored integer is cast directly to the enum; for example, "1"
                        // becomes the member whose value is 1.
                        int choice = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "DeploymentType", "0"));
                        this.DeploymentType = (GarbeNix.TaskFactory.ConnectionManagers.SharePointConnection.SharepointDeploymentType)choice;
                    }

                }

            }
            catch (Exception ex)
            {
                if (mEvents != null)
                {
                    bool fireAgain = false;
                    mEvents.FireInformation(0, "HydrateObjectWithConnectionString", ex.ToString(), "", 0, ref fireAgain);
                }
            }
        }

        #region ValidateMethods
        /// <summary>
        /// This method is used to validate the connection to make sure that the SharePoint Server and, when a proxy is used, the proxy host properties have been populated.
        /// </summary>
        public override DTSExecResult Validate(IDTSInfoEvents infoEvents)
        {
            // The server URL is checked before the proxy, so only the first missing value is
            // reported.
            if (mServerURL.Length == 0)
            {
                infoEvents.FireError(0, "SharePointDocumentsConnectionManager", "A sharepoint server has not been entered.", "", 0);
                return DTSExecResult.Failure;
            }

            // The proxy host is required only when UseProxy is true.
            if (mUseProxy && mProxyHost.Length == 0)
            {
                infoEvents.FireError(0, "SharePointDocumentsConnectionManager", "A proxy host has not been entered.", "", 0);
                return DTSExecResult.Failure;
            }

            return base.Validate(infoEvents);
        }
        #endregion

        #region Exposed Properties

        /// <summary>
        /// This Username property is used to store and retrieve the username value.
        /// </summary>
        [TaskProperty()]
        public string Username
        {
            get { return mUserName; }
            set
            {
                mUserName = value;
                // An existing cached connection is updated as well, so changes take effect without
                // releasing it.
                if (mConnection != null)
                {
                    mConnection.ServerUserName = value;
                }
            }
        }

        /// <summary>
        /// This ServerURL property is used to store and retrieve the ServerURL value.
        /// </summary>
        [TaskProperty()]
        public string ServerURL
        {
            get { return mServerURL; }
            set
            {
                mServerURL = value;
                if (mConnection != null)
                {
                    mConnection.ServerURL = value;
                }
            }
        }

        /// <summary>
        /// This password property is used to store and retrieve the password value.
        /// </summary>
        [PasswordPropertyText(true)]
        public string Password
        {
            set
            {
                mPassword = value;
                if (mConnection != null)
                {
                    mConnection.ServerPassword = value;
                }
            }
        }

        /// <summary>
        /// Password getter
        /// </summary>
        public string GetPassword()
        {
            return mPassword;
        }


        /// <summary>
        /// This Timeout property is used to store and retrieve the timeout value.
        /// </summary>
        [TaskProperty()]
        public int Timeout
        {
            get { return mTimeout; }
            set
            {
                mTimeout = value;
                if (mConnection != null)
                {
                    mConnection.ServerTimeout = value;
                }
            }
        }

        /// <summary>
        /// This UseProxy property is used to store and retrieve the UseProxy value.
        /// </summary>
        [TaskProperty()]
        public bool UseProxy
        {
            get
            {
                return mUseProxy;
            }
            // Unlike the server settings, proxy changes do not reach a connection that has already
            // been acquired.
            set
            {
                mUseProxy = value;
            }
        }

        /// <summary>
        /// This ProxyHost property is used to store and retrieve the ProxyHost value.
        /// </summary>
        [TaskProperty()]
        public string ProxyHost
        {
            get { return mProxyHost; }
            set
            {
                mProxyHost = value;
            }
        }

        /// <summary>
        /// This ProxyUserName property is used to store and retrieve the ProxyUserName value.
        /// </summary>
        [TaskProperty()]
        public string ProxyUserName
        {
            get { return mProxyUserName; }
            set
            {
                mProxyUserName = value;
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
                mProxyPassword = value;
            }
        }

        /// <summary>
        /// ProxyPassword getter
        /// </summary>
        public string GetProxyPassword()
        {
            return mProxyPassword;
        }

        /// <summary>
        /// This ProxyPort property is used to store and retrieve the ProxyPort value.
        /// </summary>
        [TaskProperty()]
        public int ProxyPort
        {
            get { return mProxyPort; }
            set { mProxyPort = value; }
        }

        /// <summary>
        /// This DeploymentType property is used to store and retrieve the Deployment Type value.
        /// </summary>
        [TaskProperty()]
        public SharePointConnection.SharepointDeploymentType DeploymentType { get; set; }

        #endregion
    }
}
