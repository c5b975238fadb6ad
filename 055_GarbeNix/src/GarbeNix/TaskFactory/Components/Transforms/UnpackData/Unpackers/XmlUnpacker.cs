#region Using Statements
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

using CommonUnpacker = GarbeNix.Common.Rest.Unpackers.XmlUnpacker;
using CommonNamespace = GarbeNix.Common.Rest.Unpackers.XmlNamespace;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// A representation of the XML namespace. 
    /// </summary>
    public class XmlNamespace : INotifyPropertyChanged
    {
        /// <summary>
        /// The prefix.
        /// </summary>
        private string prefix;

        /// <summary>
        /// The URI.
        /// </summary>
        private string uri;

        /// <summary>
        /// The event handler for the PropertyChanged event.
        /// </summary>
        private PropertyChangedEventHandler PropertyChangedEventHandler;

        /// <summary>
        /// The default constructor for a namespace.
        /// </summary>
        public XmlNamespace()
        {
        }

        /// <summary>
        /// The constructor fo r an <see cref="XmlNamespace"/>.
        /// </summary>
        /// <param name="prefix">The prefix.</param>
        /// <param name="uri">The URI.</param>
        public XmlNamespace(string prefix, string uri)
        {
            this.prefix = prefix;
            this.uri = uri;
        }

        /// <summary>
        /// Gets or sets the prefix. 
        /// </summary>
        public string Prefix
        {
            get { return prefix; }
            set
            {
                prefix = value;
                OnPropertyChanged("Prefix");
            }
        }

        /// <summary>
        /// Gets or sets the URI.
        /// </summary>
        public string Uri
        {
            get { return uri; }
            set
            {
                uri = value;
                OnPropertyChanged("Uri");
            }
        }

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                // The lock-free add retries the compare-exchange until no other thread has
                // replaced the delegate between the read and the swap.
                PropertyChangedEventHandler handler = PropertyChangedEventHandler;
                PropertyChangedEventHandler assumed;

                do
                {
                    assumed = handler;
                    PropertyChangedEventHandler newApp = (PropertyChangedEventHandler)Delegate.Combine(assumed, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref PropertyChangedEventHandler, newApp, assumed);
                }
                while (handler != assumed);
            }
            remove
            {
                // Removal uses the same compare-exchange retry loop as add, so concurrent
                // subscribe and unsubscribe calls do not lose handlers.
                PropertyChangedEventHandler handler = PropertyChangedEventHandler;
                PropertyChangedEventHandler assumed;

                do
                {
                    assumed = handler;
                    PropertyChangedEventHandler newApp = (PropertyChangedEventHandler)Delegate.Remove(assumed, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref PropertyChangedEventHandler, newApp, assumed);
                }
                while (handler != assumed);
            }
        }

        /// <summary>
        /// Notifies clients that a property value has changed.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        protected virtual void OnPropertyChanged(string propertyName = null)
        {
            // The handler is copied to a local first, so a concurrent unsubscribe cannot set it to
            // null between the check and the call.
            PropertyChangedEventHandler handler = PropertyChangedEventHandler;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// An IUnpacker for XML data.
    /// </summary>
    public class XmlUnpacker : IUnpacker
        , IGetSingleToken
    {
        /// <summary>
        /// The map of column names to XML queries.
        /// </summary>
        private readonly Dictionary<string, string> xmlQueries;

        /// <summary>
        /// The XPath query for the root node.
        /// </summary>
        private readonly string rootXPathQuery;

        /// <summary>
        /// The common XML unpacker.
        /// </summary>
        private readonly CommonUnpacker unpacker;

        /// <summary>
        /// The constructor for an XmlUnpacker.
        /// </summary>
        /// <param name="xPathQueries">A map of column names to XPath queries.</param>
        /// <param name="rootXPathQuery">The XPath query for the root. This can be null or empty.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="xPathQueries"/> null</para></exception>
        public XmlUnpacker(Dictionary<string, string> xPathQueries, string rootXPathQuery)
        {
            if (xPathQueries == null)
            {
                throw new ArgumentNullException("xPathQueries");
            }

            this.unpacker = new CommonUnpacker();
            this.xmlQueries = xPathQueries;
            this.rootXPathQuery = rootXPathQuery;
        }

        /// <summary>
        /// A constructor for XmlUnpacker.
        /// </summary>
        /// <param name="xPathQueries">A map of column names to XPath queries.</param>
        /// <param name="rootXPathQuery">The XPath query for the root. This can be null or empty.</param>
        /// <param name="namespaces">A list of namespaces to use with the XPath queries.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="xPathQueries"/> null</para></exception>
        public XmlUnpacker(Dictionary<string, string> xPathQueries, string rootXPathQuery, IEnumerable<XmlNamespace> namespaces)
        {
            if (xPathQueries == null)
            {
                throw new ArgumentNullException("xPathQueries");
            }

            this.xmlQueries = xPathQueries;
            this.rootXPathQuery = rootXPathQuery;

            // The namespaces are materialised once, so a lazy sequence is enumerated only one
            // time. A null namespaces argument throws in ToArray.
            var nses = namespaces as XmlNamespace[] ?? namespaces.ToArray();

            // With no namespaces, the parameterless common unpacker is used, matching the
            // two-argument constructor.
            this.unpacker = !nses.Any() 
                ? new CommonUnpacker() 
                : new CommonUnpacker(nses.Select(ns => new CommonNamespace(ns.Prefix, ns.Uri)));
        }

        /// <summary>
        /// Unpacks the given data.
        /// </summary>
        /// <param name="packedData">The packed data.</param>
        /// <returns>A list of dictionaries where they key is the column name and the value is the respective value for the column.</returns>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="packedData"/> is null or empty</para></exception>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            // Null and empty input are both rejected with ArgumentNullException before parsing.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            return (List<Dictionary<string, object>>)unpacker.UnpackData(xmlQueries, rootXPathQuery, packedData);
        }

        
        /// <summary>
        /// Evaluates a single query path against the XML text using any namespaces given at
        /// construction.
        /// </summary>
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

            return unpacker.GetSingleValue(packedData, tokenPath);
        }

    }
}
