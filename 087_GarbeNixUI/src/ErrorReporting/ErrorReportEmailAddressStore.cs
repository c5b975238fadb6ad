/*
 * Keeps one error-report email address and persists it as a small XML file. Load and Save hand the
 * file path to the LoadContentFrom and SaveContentTo helpers, while FromXElement and ToXElement
 * define the element shape.
 */
using System.IO;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.ErrorReporting
{
    public class ErrorReportEmailAddressStore : IXElementSerializable
    {
        #region Private Members

        private const string c_FileName = "errorReportingEmailAddress.xml";
        private readonly string _filePath;
        private string _emailAddress;

        #endregion Private Members

        #region Public Constructors

        public ErrorReportEmailAddressStore()
            : this(CoreStorageProvider.Path + c_FileName)
        {
        }

        public ErrorReportEmailAddressStore(string fileName)
        {
            _filePath = fileName;
        }

        #endregion Public Constructors

        #region Public Properties

        public string EmailAddress
        {
            get { return _emailAddress; }
            set { _emailAddress = value; }
        }

        #endregion Public Properties

        #region Public Methods

        #region IXElementSerializable Members

        public void FromXElement(System.Xml.Linq.XElement element)
        {
            if (element == null) return;

            // Reads the first attribute whatever its name; an element with no attributes leaves
            // the current address unchanged.
            var emailAttribute = element.Attributes().FirstOrDefault();
            if (emailAttribute == null) return;

            EmailAddress = emailAttribute.Value;
        }

        public void Load()
        {
            // A missing file is not an error; the address keeps its prior value, null on a new
            // instance.
            if (File.Exists(_filePath)) this.LoadContentFrom(_filePath);
        }

        public void Save()
        {
            this.SaveContentTo(_filePath);
        }

        public System.Xml.Linq.XElement ToXElement()
        {
            // Writes the address attribute that FromXElement later reads back as the first
            // attribute.
            return new System.Xml.Linq.XElement("ErrorReportEmailAddress", EmailAddress.ToXAttribute("address"));
        }

        #endregion IXElementSerializable Members

        #endregion Public Methods
    }
}
