using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// Shared base for REST connection managers; subclasses supply XML persistence, and the
    /// IDTSComponentPersist methods forward to them.
    /// </summary>
    public abstract class RestConnectionManagerBase : ConnectionManagerBase, IDTSComponentPersist
    {
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;
        /// <summary>
        /// Starts as an empty list so a new manager has no headers but never null.
        /// </summary>
        private IList<Header> _headers = new List<Header>(); 

        #region IDTSComponentPersist Members

        /// <summary>Implements IDTSComponentPersist Method that needs to be implemented to support connection managers</summary>
        /// <param name = "doc">Xml Document to write the xml to</param>
        /// <param name = "infoEvents">Informational Events that are passed from the runtime</param>
        public abstract void SavePropertiesToXml(XmlDocument doc, IDTSInfoEvents infoEvents);

        /// <summary>Implements IDTSComponentPersist Method that needs to be implemented to support connection managers</summary>
        /// <param name = "node">Xml element to read the xml from</param>
        /// <param name = "infoEvents">Informational Events that are passed from the runtime</param>
        public abstract void LoadPropertiesFromXml(XmlElement node, IDTSInfoEvents infoEvents);

        #endregion

        public IList<Header> Headers
        {
            get { return _headers; }
            set { _headers = value; }
        }

        [TaskProperty]
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return _apiReturnFormat; }
            set { _apiReturnFormat = value; }
        }

        #region IDTSComponentPersist Members

        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            this.SavePropertiesToXml(doc, infoEvents);
        }


        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            this.LoadPropertiesFromXml(node, infoEvents);
        }

        #endregion
    }
}
