/*
 * Exposes an Azure Storage account as an SSIS connection manager: it holds an account name and
 * key, saves them to and loads them from package XML, and hands out AzureStorageConnection
 * objects. The ConnectionString setter and LoadFromXML both lead to ParseConnectionString, which
 * fills the name and key fields. SaveToXML writes the connection string as an attribute and the
 * key as a separate sensitive child element. AcquireConnection needs both values set and builds a
 * new connection on each call, keeping the latest in a field that ReleaseConnection clears.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System;
    using System.ComponentModel;
    using System.Xml;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.WindowsAzure.Storage;
    using Microsoft.WindowsAzure.Storage.Auth;

    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsConnection(ConnectionType = "AzureStorageConnectionTF", DisplayName = "TF Azure Storage Connection", LocalizationType = typeof(AzureStorageConnectionManager), Description = "Connection manager for Azure Storage", UITypeName = Constants.PropertyFileUiDescription, ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")]
    public class AzureStorageConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        /// <summary>
        /// The element name under which SaveToXML writes the key and LoadFromXML recognises it.
        /// </summary>
        private const string _accountKey = "AccountKey";
        private IAzureStorageConnection connection;
        /// <summary>
        /// Captured in LoadFromXML; until then it is null, and errors in AcquireConnection and
        /// ParseConnectionString are not reported.
        /// </summary>
        private IDTSInfoEvents infoEvents;
        private string _accountName = string.Empty;
        private string _passedInAccountKey = string.Empty;

        public AzureStorageConnectionManager()
            : base()
        {
        }

        /// <summary>
        /// Name of the storage account
        /// </summary>
        [TaskPropertyAttribute()]
        public string AccountName
        {
            get
            {
                return this._accountName;
            }

            set
            {
                this._accountName = value;
            }
        }

        /// <summary>
        /// The key has only a write-only property, so code inside this class reads it through this
        /// method.
        /// </summary>
        public string GetAccountKey()
        {
            return this._passedInAccountKey;
        }

        public string AccountKey
        {
            set
            {
                this._passedInAccountKey = value;
            }
        }

        /// <summary>
        /// Takes the XML node and converts the settings into connection manager properties
        /// </summary>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                // Hold on to the infoEvents object so we can use it later.
                this.infoEvents = infoEvents;
                string typeName = this.GetType().Name;

                // The element must be named after the runtime type, matching what SaveToXML
                // writes.
                if (node.Name != typeName)
                {
                    throw new XmlException("Unexpected node name: " + typeName);
                }

                string connectionString = node.GetAttribute("ConnectionString", string.Empty);

                // A missing or empty attribute leaves the current name and key untouched.
                if (!string.IsNullOrEmpty(connectionString))
                {
                    this.ConnectionString = connectionString;
                }

                // This runs after the connection string is applied, so a key stored in its own
                // child element replaces any key parsed from the string.
                foreach (XmlNode currentNode in node.ChildNodes)
                {
                    if (currentNode.Name == AzureStorageConnectionManager._accountKey)
                    {
                        this._passedInAccountKey = currentNode.InnerText;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure here, including a wrong element name, is reported through the
                // infoEvents passed in rather than thrown.
                infoEvents.FireError(0, "Union Computing Zip Connection Manager", ex.ToString(), string.Empty, 0);
            }
        }

        /// <summary>
        /// Converts the current instance of the <see cref="AzureStorageConnectionManager"/> 
        /// into XML
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            string typeName = this.GetType().Name;
            XmlElement componentElement = doc.CreateElement(string.Empty, typeName, string.Empty);
            doc.AppendChild(componentElement);

            XmlAttribute uriAttribute = doc.CreateAttribute("ConnectionString");
            uriAttribute.Value = this.ConnectionString;
            componentElement.Attributes.Append(uriAttribute);

            // The key is written only when one is set; otherwise the saved XML holds just the
            // connection string attribute.
            if (!string.IsNullOrEmpty(this._passedInAccountKey))
            {
                componentElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, AzureStorageConnectionManager._accountKey, this._passedInAccountKey));
            }
        }

        public override void ReleaseConnection(object connection)
        {
            this.connection = null;
            base.ReleaseConnection(connection);
        }

        public override object AcquireConnection(object txn)
        {
            // Both checks run before the try block, so these exceptions reach the caller without
            // being reported as information.
            if (string.IsNullOrEmpty(this.AccountName))
            {
                throw new ArgumentNullException("AccountName");
            }

            if (string.IsNullOrEmpty(this.GetAccountKey()))
            {
                throw new ArgumentNullException("AccountKey");
            }

            try
            {
                this.connection = new AzureStorageConnection(this.AccountName, this.GetAccountKey());
                return this.connection;
            }
            catch (Exception ex)
            {
                // With no info events captured, the exception is swallowed and the caller gets
                // null instead of a connection.
                if (this.infoEvents == null)
                {
                    return null;
                }

                bool fireAgain = false;
                this.infoEvents.FireInformation(0, "Azure Storage Connection Manager", ex.Message, string.Empty, 0, ref fireAgain);
                throw;
            }
        }

        /// <summary>
        /// Gets or sets the connection string.
        /// </summary>
        public override string ConnectionString
        {
            get
            {
                // Built from this object's current state on every read instead of coming from the
                // base, so it reflects the latest name and key.
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }

            set
            {
                // The base value is stored first, and then the name and key fields are refreshed
                // from the same string.
                base.ConnectionString = value;
                this.ParseConnectionString(value);
            }
        }

        /// <summary>
        /// Parses the connection string and sets the fields
        /// </summary>
        private void ParseConnectionString(string connectionString)
        {
            try
            {
                if (string.IsNullOrEmpty(connectionString))
                {
                    return;
                }

                // Each value is looked up by its own name, passing an empty string as the default.
                this.AccountKey = PropertyPersister.GetValueFromConnectionString(connectionString, "AccountKey", string.Empty);
                this.AccountName = PropertyPersister.GetValueFromConnectionString(connectionString, "AccountName", string.Empty);
            }
            catch (Exception ex)
            {
                // Parse failures are reported as information only when info events are available;
                // otherwise they are dropped, and the fields keep whatever was set before the
                // failure.
                if (this.infoEvents != null)
                {
                    bool fireAgain = false;
                    this.infoEvents.FireInformation(0, "Azure Storage Connection Manager", ex.ToString(), string.Empty, 0, ref fireAgain);
                }
            }
        }
    }
}
