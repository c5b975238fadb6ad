/*
 * Stores one Excel file path and hands that path back as the connection object. The path travels
 * inside a connection string: SaveToXML writes the ConnectionString getter's output as an
 * attribute, and LoadFromXML assigns that attribute back to ConnectionString, whose setter copies
 * FilePath out of it. The info events captured at load time are kept for later error reporting.
 */
using System;
using System.Xml;
using  Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.Excel
{
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DtsConnection(ConnectionType = "ExcelConnectionTF",
		DisplayName = "TF Excel Connection",
		Description = "Connection manager for Task Factory Excel",
		LocalizationType = typeof(ExcelConnectionManager),
		ConnectionContact = "Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example",
		UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ExcelConnectionUI, GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
	public class ExcelConnectionManager : ConnectionManagerBase, IDTSComponentPersist
	{
		public ExcelConnectionManager() { }

		#region Fields
		/// <summary>
		/// Set only by LoadFromXML; until then, failures while reading the connection string are
		/// swallowed without any report.
		/// </summary>
		private IDTSInfoEvents _events;
		private string _filePath = string.Empty;


		#endregion //Fields

		#region UI Designer Properties

		[TaskProperty]
		public string FilePath
		{
			get { return _filePath; }
			set { _filePath = value; }
		}
		#endregion //UI Designer Properties


		#region DTS Function

		public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
		{
			try
			{
				_events = infoEvents;
				string elementName = GetType().Name;
				// The element name is the runtime type name, the same name SaveToXML writes. A
				// mismatch is turned into an exception that the catch block reports through
				// FireError, so the caller never sees it thrown.
				if (node.Name == elementName)
				{
					//Check for the ConnectionString Attribute.
					string connectionString = node.GetAttribute("ConnectionString", string.Empty);
					// A missing or empty attribute leaves the current FilePath untouched.
					if (!string.IsNullOrEmpty(connectionString)) ConnectionString = connectionString;

				}
				else
					throw new XmlException("Persisted element is not of type " + elementName);
			}
			catch (Exception ex)
			{
				infoEvents.FireError(0, "LoadFromXML", ex.ToString(), string.Empty, 0);
			}
		}

		/// <summary>
		/// Saves the connection manager to XML.
		/// </summary>
		/// <param name="doc">The doc.</param>
		/// <param name="infoEvents">The info events.</param>
		public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
		{
			string elementName = GetType().Name;
			XmlElement element = doc.CreateElement(string.Empty, elementName, string.Empty);
			// The element is appended straight to the document, so it becomes the root of the
			// document passed in.
			doc.AppendChild(element);

			//Write the connection string
			XmlAttribute connectionString = doc.CreateAttribute("ConnectionString");
			connectionString.Value = ConnectionString;
			element.Attributes.Append(connectionString);
		}

		#endregion

		#region Package Related Functions (ConnectionManagerBase)
		/// <summary>
		/// Releases all resources.
		/// </summary>
		/// <param name="connection">The connection.</param>
		public override void ReleaseConnection(Object connection)
		{
			base.ReleaseConnection(connection);
		}

		/// <summary>
		/// Creates a new instance of the connection.
		/// </summary>
		/// <param name="txn">The PSM aquiring the connection.</param>
		/// <returns>A new instance of the connection.</returns>
		public override Object AcquireConnection(Object txn)
		{
			// This check runs before anything else, so an empty path throws here. No file is
			// opened; callers receive the path string itself.
			if (string.IsNullOrEmpty(FilePath)) throw new NullReferenceException("The File Path cannot be empty or null");

			try
			{
				return FilePath;
			}
			catch (Exception ex)
			{

				if (_events == null)
					return null;

				var cancel = false;
				_events.FireInformation(0, "AcquireConnection", ex.Message, string.Empty, 0, ref cancel);
				throw;
			}
		}

		/// <summary>
		/// Gets or sets the connection string.
		/// </summary>
		/// <value>The connection string.</value>
		public override string ConnectionString
		{
			get
			{
				// The getter is rebuilt from the current properties rather than read from the base
				// class, so a FilePath edited in the designer shows up without resetting the
				// string.
				return PropertyPersister.PersistObjectToConnectionString(this).ToString();
			}
			set
			{
				// The raw value is kept in the base class first, and FilePath is then refreshed
				// from it.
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
			try
			{
				if (string.IsNullOrEmpty(value))
					return;
				// A string without a FilePath key yields the empty default, which makes a later
				// AcquireConnection throw.
				FilePath = PropertyPersister.GetValueFromConnectionString(value, "FilePath", string.Empty);
			}
			catch (Exception ex)
			{
				if (_events != null)
				{
					var cancel = false;
					_events.FireInformation(0, "HydrateObjectWithConnectionString", ex.ToString(), string.Empty, 0, ref cancel);
				}
			}

		}
		#endregion
	}
}
