using System.Collections.Generic;
using System.Linq;
using System.Xml;

using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// Brings REST API connectivity to SQL Server Integration Services
    /// using the .net framework WebRequest object
    /// </summary>
    public abstract class RestConnectionManagerBase : ConnectionManagerBase, IDTSComponentPersist
    {
        #region interface IDTSComponentPersist implementation
        /// <summary>
        /// Save the connection manager specific properties 
        /// (e.g. Name, Value and Description)
        /// to the XML document
        /// </summary>
        /// <param name="doc">XmlDocument of the package being saved</param>
        /// <param name="infoEvents">Events to be trapped in the package while saving occurs here.</param>
        public abstract void SavePropertiesToXml(XmlDocument doc, IDTSInfoEvents infoEvents);

        /// <summary>
        /// Get the connection manager specific properties from the XML document
        /// </summary>
        /// <param name="node">Element to retrieve the XML for</param>
        /// <param name="infoEvents">Events to be trapped in the package while restoring occurs here.</param>
        public abstract void LoadPropertiesFromXml(XmlElement node, IDTSInfoEvents infoEvents);
        #endregion
        #region data values
        /// <summary>
        /// Headers and format are held here so they are kept with the package settings.
        /// </summary>
        IList<Header> rh = new List<Header>();
        Enums.ApiReturnFormat apiReturnFormat = Enums.ApiReturnFormat.Json;
        #endregion
        /// <summary>
        /// The list is exposed directly, so changes made by a caller alter the stored headers.
        /// </summary>
        public IList<Header> Headers { get { return rh; } set { rh = value; } }
        /// <summary>
        /// What format should the results be returned as?
        /// </summary>
        [TaskPropertyAttribute]
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get
            {
                return apiReturnFormat;
            }
            set
            {
                apiReturnFormat = value;
            }
        }

        #region constructors
        /// <summary>
        /// Constructor
        /// </summary>
        protected RestConnectionManagerBase()
            : base()
        {
        }
        #endregion

        #region interface IDTSComponentPersist implementation
        /// <summary>
        /// Persistence is delegated to the derived class's SavePropertiesToXml; LoadFromXML below
        /// mirrors it.
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            //Save the properties for this connection manager into the XML DOM in the package
            this.SavePropertiesToXml(doc, infoEvents);
        }

        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            this.LoadPropertiesFromXml(node, infoEvents);
        }
        #endregion
    }
}
