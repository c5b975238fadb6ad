using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.TaskFactory.Common;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// Base class that all Rest Connection managers should implement.
    /// </summary>
    /// <remarks>
    /// Created 07-12-2013
    /// </remarks>
    public abstract class RestConnectionManagerBase : ConnectionManagerBase, IDTSComponentPersist
    {
        /// <summary>
        /// JSON is the default return format until it is set or loaded.
        /// </summary>
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;
        /// <summary>
        /// The header list starts empty rather than null, so callers can enumerate it without a
        /// null check.
        /// </summary>
        private IList<Header> _headers = new List<Header>();

        /// <summary>
        /// Saves to XML.
        /// </summary>
        /// <param name="doc">The doc.</param>
        /// <param name="infoEvents">The information events.</param>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", MessageId = "System.IO.StreamWriter")]
        public void SaveToXML(System.Xml.XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            // Saving delegates to the subclass, which decides which properties are written.
            SavePropertiesToXml(doc, infoEvents);
        }

        ///<summary>
        ///
        ///              Inherited from IDTSPropertiesPersistence.SavePropertiesToXml.
        ///              The persistence method is done in the task for all public and private properties.
        ///              
        ///</summary>
        ///<param name="doc">The Xml document.</param>
        /// <param name="infoEvents">The information events.</param>
        public abstract void SavePropertiesToXml(System.Xml.XmlDocument doc, IDTSInfoEvents infoEvents);

        ///<summary>
        ///              Inherited from IDTSPropertiesPersistence.LoadPropertiesFromXml.
        ///              The persistence method is done in the task for all public and private properties.
        ///              
        ///</summary>
        ///<param name="node">The Xml element.</param>
        /// <param name="infoEvents">The information events.</param>
        public void LoadFromXML(System.Xml.XmlElement node, IDTSInfoEvents infoEvents)
        {
            // Loading delegates to the subclass, which must read back what SavePropertiesToXml
            // wrote.
            LoadPropertiesFromXml(node, infoEvents);
        }

        ///<summary>
        ///              Inherited from IDTSPropertiesPersistence.LoadPropertiesFromXml.
        ///              The persistence method is done in the task for all public and private properties.
        ///              
        ///</summary>
        ///<param name="node">The Xml element.</param>
        /// <param name="infoEvents">The information events.</param>
        public abstract void LoadPropertiesFromXml(System.Xml.XmlElement node, IDTSInfoEvents infoEvents);

        /// <summary>
        /// Gets/sets the list of headers that should be passed with the request.
        /// </summary>
        /// <value>
        /// The headers.
        /// </value>
        /// <remarks>
        /// Created: 05-12-2016
        /// </remarks>
        public IList<Header> Headers
        {
            get { return _headers; }
            // The setter accepts null, after which Headers returns null.
            set { _headers = value; }
        }

        /// <summary>
        /// Gets or sets the Api Return format
        /// </summary>
        /// <value>
        /// The Api Return format
        /// </value>
        /// <remarks>
        /// Created 06-27-2016
        /// </remarks>
        [TaskProperty]
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return _apiReturnFormat; }
            set { _apiReturnFormat = value; }
        }
    }
}
