using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using GarbeNix.TaskFactory.Hadoop.WebClient.WebHDFSClient;

namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
    /// <summary>
    /// Custom connection for the Hadoop connection 
    /// </summary>
    /// <remarks>
    /// This has all of the information required to create a connection for both 
    /// the Hadoop File System Source and Destination 
    /// </remarks>
    [DtsConnectionAttribute(
           ConnectionContact = "GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example",  // contact information
           ConnectionType = "HadoopConnectionManagerTF", // String used internally to create the connection
           DisplayName = "TF Hadoop WebHDFS Connection Manager", //The name the user will see the drop down list                              
           LocalizationType = typeof(HadoopConnectionManager),
           Description = "Connection manager for Task Factory Hadoop Source and Destination Components", // The user sees this, the tool has a label for connections                               
           UITypeName =
               "GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop.HadoopConnectionUI, " +
               "GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, " +
               "PublicKeyToken=47acf905d0337c39"
       )]
    [EditorBrowsable(EditorBrowsableState.Never)]     
    public class HadoopConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    { 
        /// <summary>
        /// One connection is created lazily and, once it has connected, reused for the lifetime
        /// of this manager.
        /// </summary>
        private IHadoopConnection _connection;
        private string _serverHost;
        private string _userName;
        /// <summary>
        /// Default constructor
        /// </summary>
        public HadoopConnectionManager()
        {
        }

        /// <summary>
        /// AcquireConnection is called any time the component needs to connect to the
        /// database. i.e. if trying to validate metadata or to execute.
        /// </summary>
        /// <param name="txn">the object used to track transactions</param>
        /// <returns>the existing hadoop connection or a newly connected one</returns>
        public override object AcquireConnection(object txn)
        { 
            var connection = _connection;
            // Once a connection exists it is returned without reconnecting, so changes to
            // ServerHost or UserName take effect only on a new manager.
            if(_connection != null) return connection;

 
            connection = new HadoopConnection();
            // ServerHost must be an absolute URI, or the Uri constructor throws. Only a connection
            // that connected is cached, so a failed one is tried again on the next acquire.
            var success = connection.Connect(new Uri(ServerHost), UserName);

            if (success) _connection = connection;
            return connection;
        }

        /// <summary>
        /// this is called before any UI events such as designing the task
        /// from the connection manager to load the configuration.
        /// </summary>
        /// <param name="rootElement">Xml XmlElement</param>
        /// <param name="events">Sql Data Tool List of events</param>
        public void LoadFromXML(XmlElement rootElement, IDTSInfoEvents events)
        {
            // The expected name is fixed rather than taken from the runtime type, so a subclass
            // must still save under this name.
            if (rootElement.Name != "HadoopConnectionManager")
                throw new Exception("Unexpected node passed to load from XML");
              
            var connectionString = 
                rootElement.GetAttribute("ConnectionString", String.Empty);

            // This is assigned even when the attribute is empty. SetValuesByConnectionString then
            // leaves the properties unchanged.
            ConnectionString = connectionString;
        }

        /// <summary>
        /// keeps the connection for reuse, nothing is released
        /// </summary>
        /// <param name="connection">the hadoop connection object</param>
        public override void ReleaseConnection(object connection)
        {
            
        }


        /// <inheritdoc />
        /// <summary>
        /// gets the connection string from the full connection string saved in the SSIS package
        /// </summary>
        public override string ConnectionString
        {
            get
            { 
                return (string) PropertyPersister.PersistObjectToConnectionString(this);
            }
            set
            {
                base.ConnectionString = value;
                SetValuesByConnectionString(value);
            }
        }

        /// <summary>
        /// sets the properties of the connection manager from the connection string passed
        /// </summary>
        /// <param name="connectionString">the connection string</param>
        private void SetValuesByConnectionString(string connectionString)
        {
            // Empty input keeps the current ServerHost and UserName.
            if(string.IsNullOrEmpty(connectionString))
                return;

            // Missing keys become empty strings, not null.
            ServerHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerHost", string.Empty);
            UserName = PropertyPersister.GetValueFromConnectionString(connectionString, "UserName", string.Empty); 
        }

        /// <summary>
        /// saves the connection string to the package xml
        /// </summary>
        /// <param name="doc">the xml document to save the connection string into</param>
        /// <param name="events">Sql Data Tool List of events</param>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents events)
        {
            // create a rot node from the document
            var rootElement = doc.CreateElement(string.Empty, "HadoopConnectionManager", string.Empty);
            // The root element is appended directly to the document passed in, with only the
            // connection string stored as an attribute.
            doc.AppendChild(rootElement);
 
            // store connection string attribute
            var attri = doc.CreateAttribute("ConnectionString");
            attri.Value = ConnectionString;
            rootElement.Attributes.Append(attri);
        }

        /// <summary>
        /// web host for the instance of the Hadoop HttpFS
        /// </summary>
        [TaskPropertyAttribute]
        public string ServerHost
        {
            get { return _serverHost; }
            set { _serverHost = value; }
        }

        /// <summary>
        /// user name passed to the WebHDFS service
        /// </summary>
        [TaskPropertyAttribute]
        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

    }

    /// <summary>
    /// Exception to throw when atempting to execute a command when not 
    /// connected to a hadoop http service
    /// </summary>
    [Serializable]
    public class NotConnectedException : Exception
    {
        /// <summary>
        /// Only a parameterless constructor exists, so the exception carries the default message.
        /// </summary>
        public NotConnectedException() { }
    }

}
