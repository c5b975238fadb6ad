using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Rest.Unpackers;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    ///<summary>
    /// Put together key value pairs from an xml document using xpath queries
    ///</summary>
    public class XmlUnpacker : IUnpacker, IGetSingleToken
    {
        private readonly Dictionary<string, string> _xPathQueries;
        private readonly string _rootXPathQuery;
        /// <summary>
        /// The library unpacker does the XPath work; this class only checks arguments and adapts
        /// the types.
        /// </summary>
        private readonly GarbeNix.Common.Rest.Unpackers.XmlUnpacker _restXmlUnpacker;

        ///<summary>
        /// </summary>
        ///<param name="xPathQueries">Collection of xpath queries and key names</param>
        ///<param name="rootXPathQuery">Root level xpath to enumerate</param>
        ///<exception cref="ArgumentNullException">Thrown when <paramref name="xPathQueries"/> is a null reference</exception>
        public XmlUnpacker(Dictionary<string, string> xPathQueries, string rootXPathQuery)
        {
            if (xPathQueries == null)
            {
                throw new ArgumentNullException("xPathQueries");
            }

            _restXmlUnpacker = new GarbeNix.Common.Rest.Unpackers.XmlUnpacker();

            _xPathQueries = xPathQueries;
            _rootXPathQuery = rootXPathQuery;
        }

        ///<summary>
        /// Instantiate an unpacker to handle namespaced XML data
        ///</summary>
        ///<param name="xPathQueries"></param>
        ///<param name="rootXPathQuery"></param>
        ///<param name="namespaces"></param>
        ///<exception cref="ArgumentNullException">Thrown when <paramref name="xPathQueries"/> is a null reference</exception>
        public XmlUnpacker(Dictionary<string, string> xPathQueries, string rootXPathQuery, IEnumerable<XmlNamespace> namespaces)
        {
            if (xPathQueries == null)
            {
                throw new ArgumentNullException("xPathQueries");
            }

            _xPathQueries = xPathQueries;
            _rootXPathQuery = rootXPathQuery;

            // A null namespaces argument fails here, before any check, since only xPathQueries is
            // tested.
            var namespacesList = namespaces as XmlNamespace[] ?? namespaces.ToArray();
            // An empty namespace list builds the same library unpacker as the two-argument
            // constructor.
            _restXmlUnpacker = !namespacesList.Any() ? new GarbeNix.Common.Rest.Unpackers.XmlUnpacker() : new GarbeNix.Common.Rest.Unpackers.XmlUnpacker(namespacesList.Select(x => new Common.Rest.Unpackers.XmlNamespace(x.Prefix, x.Uri)));
        }

        ///<summary>
        ///</summary>
        ///<param name="packedData"></param>
        ///<returns></returns>
        ///<exception cref="ArgumentNullException">Thrown when <paramref name="packedData"/> is a null reference(Nothing in Visual Basic) or empty string</exception>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                // An empty string is rejected with ArgumentNullException too, so callers see one
                // exception type for both cases.
                throw new ArgumentNullException("packedData");
            }

            var newDictionary = _restXmlUnpacker.UnpackData(_xPathQueries, _rootXPathQuery, packedData);
            
            // The cast fails with InvalidCastException if the library returns any other concrete
            // collection than List.
            return (List<Dictionary<string, object>>)newDictionary;
        }

        ///<summary>
        ///Unpacks an xml string for a specific value
        ///</summary>
        ///<param name="packedData"></param>
        ///<param name="tokenPath">xPath</param>
        ///<returns></returns>
        ///<exception cref="ArgumentNullException">Thrown when <paramref name="packedData"/> is a null reference(Nothing in Visual Basic)</exception>
        public object GetSingleToken(string packedData, string tokenPath)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException("tokenPath");
            }

            // Both arguments must be non-empty; the lookup itself is left to the library unpacker.
            return _restXmlUnpacker.GetSingleValue(packedData, tokenPath);
        }
    }
}
