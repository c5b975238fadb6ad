/*
 * Base for the nodes of a filter tree. Each node tests a schema difference or an entry against an
 * inheritance setting passed in by the caller. It exposes its children through IEnumerable by
 * routing both GetEnumerator forms to GetGenericEnumerator. It reads and writes itself as XML
 * through ReadXmlInternal and WriteXmlInternal, which subclasses supply. The XmlInclude list names
 * the concrete node types the XML serializer may meet under this base, and subclasses call
 * OnUpdated to raise Updated when a setting changes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.SchemaElements;
using GarbeNix.Common.Helper;

namespace Garvibex.SchemaEngine.Filtering
{
    [Serializable]
    [XmlInclude(typeof(CompoundFilter))]
    [XmlInclude(typeof(TextFilterPredicate))]
    [XmlInclude(typeof(ObjectTypeFilterPredicate))]
    [XmlInclude(typeof(ObjectTypeGroupFilterPredicate))]
    [XmlInclude(typeof(RootFilter))]
    public abstract class FilterElement : IEnumerable<FilterElement>, IXmlSerializable
    {
        #region Fields

        /// <summary>
        /// Tag is held for callers and is never read by this class.
        /// </summary>
        private object _tag;

        #endregion

        #region Events

        public event EventHandler<EventArgs> Updated;

        protected virtual void OnUpdated()
        {
            EventHandlerExtensions.Raise(this.Updated, this);
        }

        #endregion

        #region Abstract Methods

        public abstract bool Matches(SchemaDifference difference, FilterInheritance inheritance);

        public abstract bool Matches(SysEntry entry, FilterInheritance inheritance);

        protected abstract IEnumerator<FilterElement> GetGenericEnumerator();

        #endregion

        #region Abstract Properties

        /// <summary>
        /// Internal wrapper so other filtering code can read a node's one-line description while
        /// subclasses only override the protected abstract property.
        /// </summary>
        [XmlIgnore]
        internal string LogicalDescription
        {
            get { return this.LogicalDescriptionInternal; }
        }

        [XmlIgnore]
        protected abstract string LogicalDescriptionInternal { get; }

        #endregion

        #region Public Properties

        IEnumerator<FilterElement> IEnumerable<FilterElement>.GetEnumerator()
        {
            return this.GetGenericEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetGenericEnumerator();
        }

        public object Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        #endregion

        #region IXmlSerializable Members

        /// <summary>
        /// No schema is supplied, so reading and writing rely only on the two methods below.
        /// </summary>
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            this.ReadXmlInternal(reader);
        }

        public void WriteXml(XmlWriter writer)
        {
            this.WriteXmlInternal(writer);
        }

        #endregion

        #region Abstract XML Serialization Methods

        protected abstract void ReadXmlInternal(XmlReader reader);

        protected abstract void WriteXmlInternal(XmlWriter writer);

        #endregion
    }
}
