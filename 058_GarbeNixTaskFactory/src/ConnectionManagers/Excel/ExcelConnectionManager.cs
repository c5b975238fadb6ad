/*
 * An SSIS connection manager whose only setting is a file path, which is carried inside the
 * connection string. Setting ConnectionString parses FilePath back out through PropertyPersister,
 * and reading it serialises the current properties again. LoadFromXML and SaveToXML persist that
 * string as an attribute on an element named after the class. AcquireConnection hands out the path
 * itself rather than an open connection, and errors are reported through the info events captured
 * during load.
 */
using System;
using System.ComponentModel;
using System.Xml;

using Microsoft.SqlServer.Dts.Runtime;


namespace GarbeNix.TaskFactory.ConnectionManagers.Excel
{
    /// <summary>
    /// EditorBrowsable Never hides the class from IntelliSense. DtsConnection registers it with
    /// SSIS under ConnectionType ExcelConnectionTF and names the UI type the designer opens to edit
    /// it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsConnectionAttribute(
            UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ExcelConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
            ConnectionType = "ExcelConnectionTF",
            DisplayName = "TF Excel Connection",
            LocalizationType = typeof(ExcelConnectionManager),
            Description = "Connection manager for Task Factory Excel",
            ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")]
    public class ExcelConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        #region Instance Variables
        /// <summary>
        /// Captured only in LoadFromXML, so until a load happens the error paths in
        /// AcquireConnection and SetProperties have no event sink.
        /// </summary>
        private IDTSInfoEvents infoEvents = null;
        private string filePath = string.Empty;
        #endregion


        #region Constructors
        public ExcelConnectionManager()
        {

        }
        #endregion



        #region Properties
        [TaskProperty]
        public string FilePath
        {
            get
            {
                return filePath;
            }
            set
            {
                filePath = value;
            }
        }
        #endregion
        #region IDTSComponentPersist Members
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                this.infoEvents = infoEvents;

                string nodeName = this.GetType().Name;

                // SaveToXML writes an element named after this class, so any other element name is
                // rejected; the exception is caught below and reported, not propagated.
                if (node.Name != nodeName)
                {
                    throw new XmlException("The attempt to call LoadFromXML failed.\r\n"
                                         + "The element name passed to the function was " + nodeName);
                }

                string connectstring = node.GetAttribute("ConnectionString", string.Empty);

                // A missing or empty attribute leaves the current properties as they are.
                if (!string.IsNullOrEmpty(connectstring))
                {
                    ConnectionString = connectstring;
                }
            }
            catch (Exception ex)
            {
                // Reported through the passed-in events and swallowed, so a bad node does not stop
                // the package load.
                infoEvents.FireError(0, "Load From XML", ex.ToString(), string.Empty, 0);
            }
        }

        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            string nodeName = this.GetType().Name;

            XmlElement nodeMain = doc.CreateElement(string.Empty, nodeName, string.Empty);

            // The element is appended directly to the supplied document rather than to an existing
            // parent element.
            doc.AppendChild(nodeMain);

            XmlAttribute nodeAttribute = doc.CreateAttribute("ConnectionString");
            // The ConnectionString getter rebuilds the string from current properties, so the
            // saved value reflects FilePath at save time.
            nodeAttribute.Value = this.ConnectionString;

            nodeMain.Attributes.Append(nodeAttribute);
        }
        #endregion

        #region ConnectionManagerBase Members
        public override void ReleaseConnection(object connection)
        {
            base.ReleaseConnection(connection);
        }

        public override object AcquireConnection(object txn)
        {
            // This check sits outside the try, so a missing path always reaches the caller as a
            // NullReferenceException.
            if (string.IsNullOrEmpty(FilePath))
            {
                throw new NullReferenceException("TF Excel connection manager. No file path specified.");
            }

            try
            {
                // Consumers receive the path string and open the file themselves.
                return FilePath;
            }
            catch (Exception ex)
            {
                if (infoEvents == null)
                {
                    return null;
                }

                bool cancel = false;
                infoEvents.FireInformation(0, "Info", ex.Message, string.Empty, 0, ref cancel);

                throw;
            }
        }

        public override string ConnectionString
        {
            get
            {
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                // The base class stores the raw string first, then SetProperties copies FilePath
                // out of it; the getter ignores the stored value and re-serialises instead.
                base.ConnectionString = value;
                this.SetProperties(value);
            }
        }

        #endregion
        #region Private Methods

        private void SetProperties(string connectString)
        {
            try
            {
                // A null or empty string keeps the existing FilePath instead of clearing it.
                if (string.IsNullOrEmpty(connectString))
                {
                    return;
                }

                // Looks up the FilePath key, passing string.Empty as the default value.
                FilePath = PropertyPersister.GetValueFromConnectionString(connectString, "FilePath", string.Empty);
            }
            catch (Exception ex)
            {
                // Parse failures are swallowed; they are only reported if LoadFromXML has already
                // supplied an events object.
                if (infoEvents != null)
                {
                    bool cancel = false;
                    infoEvents.FireInformation(0, "Info", ex.ToString(), string.Empty, 0, ref cancel);
                }
            }
        }

        #endregion
    }
}
