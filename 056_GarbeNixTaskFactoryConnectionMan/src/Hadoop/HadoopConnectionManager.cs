using System;
using System.ComponentModel;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using System.Xml;

namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DtsConnection(ConnectionType = "HadoopConnectionManagerTF",
		DisplayName = "TF Hadoop WebHDFS Connection Manager",
		Description = "Connection manager for Task Factory Hadoop Source and Destination Components",
		LocalizationType = typeof(HadoopConnectionManager),
		ConnectionContact = "Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example",
		UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop.HadoopConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
	public class HadoopConnectionManager : ConnectionManagerBase, IDTSComponentPersist
	{
		#region Fields

		/// <summary>
		/// It is cached after the first successful acquire and is never cleared, because ReleaseConnection
		/// does nothing.
		/// </summary>
		private IHadoopConnection _connection;

		#endregion //Fields

		#region SSIS Methods

		/// <summary>
		/// Creates a new instance of the connection.
		/// </summary>
		/// <param name="txn">The PSM aquiring the connection.</param>
		/// <returns>A new instance of the connection.</returns>
		public override object AcquireConnection(object txn)
		{
			// Later calls return the cached connection even if ServerHost or UserName have changed
			// since.
			var connection = _connection;
			if (_connection != null)
			{
				return connection;
			}
			connection = new HadoopConnection();
			// new Uri throws when ServerHost is null or not an absolute URI. Connect returns false
			// when it finds no home directory; only a connection that connected is cached.
			if (connection.Connect(new Uri(ServerHost),UserName))
			{
				_connection = connection;
			}
			return connection;
		}

		/// <summary>
		/// Loads the connection manager from XML.
		/// </summary>
		/// <param name="rootElement">The root element.</param>
		/// <param name="events">The events.</param>
		public void LoadFromXML(XmlElement rootElement, IDTSInfoEvents events)
		{
			// The root name is fixed here, unlike the other managers which use the type name; it
			// must match SaveToXML.
			if (rootElement.Name != "HadoopConnectionManager")
			{
				throw new Exception("Could not load Hadoop Connection Manager. Invalid root node found");
			}
			var connecxtionString = rootElement.GetAttribute("ConnectionString", string.Empty);
			// Unlike the other managers, an empty attribute is still assigned; Hydrate then
			// returns early and keeps the current properties.
			ConnectionString = connecxtionString;
		}

		/// <summary>
		/// Releases the connection.
		/// </summary>
		/// <param name="connection">The connection.</param>
		public override void ReleaseConnection(Object connection)
		{
			//No need to clean anything up now since we are utilizing REST service
		}

		/// <summary>
		/// Gets or sets the connection string.
		/// </summary>
		/// <value>The connection string.</value>
		public override string ConnectionString
		{
			get
			{
				// The cast assumes the persister returns a string, while the other managers call
				// ToString.
				return (string)PropertyPersister.PersistObjectToConnectionString(this);
			}
			set
			{
				base.ConnectionString = value;
				HydrateObjectWithConnectionString(value);
			}
		}

		/// <summary>
		/// Hydrates the object with connection string.
		/// </summary>
		/// <param name="value">The value.</param>
		private void HydrateObjectWithConnectionString(string value)
		{
			// An empty value keeps the existing ServerHost and UserName.
			if (string.IsNullOrEmpty(value))
			{
				return;
			}
			ServerHost = PropertyPersister.GetValueFromConnectionString(value, "ServerHost", string.Empty);
			UserName = PropertyPersister.GetValueFromConnectionString(value, "UserName", string.Empty);
		}

		/// <summary>
		/// Saves the connection manager to XML.
		/// </summary>
		/// <param name="doc">The doc.</param>
		/// <param name="events">The events.</param>
		public void SaveToXML(XmlDocument doc, IDTSInfoEvents events)
		{
			var root = doc.CreateElement(string.Empty, "HadoopConnectionManager", string.Empty);
			doc.AppendChild(root);

			//Write the connection string
			var connectionString = doc.CreateAttribute("ConnectionString");
			connectionString.Value = ConnectionString;
			root.Attributes.Append(connectionString);
		}	

		#endregion SSIS Methods

		#region Attributes

		/// <summary>
		/// Gets or sets the server host.
		/// </summary>
		/// <value>The server host.</value>
		[TaskProperty]
		public string ServerHost { get; set; }

		/// <summary>
		/// Gets or sets the name of the user.
		/// </summary>
		/// <value>The name of the user.</value>
		[TaskProperty]
		public string UserName { get; set; }

		#endregion //Attributes
	}
	/// <summary>
	/// Thrown by HadoopConnection when an operation runs before a successful Connect.
	/// </summary>
	[Serializable]
	public class NotConnectedException : Exception
	{
		public NotConnectedException()
			: base() { }
	}
}
