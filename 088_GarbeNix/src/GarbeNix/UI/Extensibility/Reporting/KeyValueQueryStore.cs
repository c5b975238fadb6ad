/*
 * Combines a dictionary with XML conversion through four caller-supplied delegates: key to text,
 * text to key, value to element, and element to value. Each entry is written as a "KeyValuePair"
 * element whose "key" attribute holds the key text and whose first child holds the value.
 * GetOrCreateValue and SetValue give the store's users write access, while FromXElement replaces
 * the whole content.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.ComponentModel;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    [Localizable(false)]
    internal class KeyValueQueryStore<TKey, TValue> : Dictionary<TKey, TValue>, IKeyValueQueryStore<TKey, TValue>, IXElementSerializable
        where TValue : new()
    {
        #region Fields
        private readonly Func<TValue, XElement> valueWriter;

        private readonly Func<string, TKey> keyReader;

        private readonly Func<XElement, TValue> valueReader;

        private readonly Func<TKey, string> keyWriter;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// All four delegates are required. A null one throws at construction, rather than later
        /// during serialization.
        /// </summary>
        public KeyValueQueryStore(Func<TKey,string> keyWriter, Func<string, TKey> keyReader, Func<TValue, XElement> valueWriter, Func<XElement, TValue> valueReader)
        {
            if (keyWriter == null)
            {
                throw new System.ArgumentNullException("keyWriter");
            }

            if (keyReader == null)
            {
                throw new System.ArgumentNullException("keyReader");
            }

            if (valueWriter == null)
            {
                throw new System.ArgumentNullException("valueWriter");
            }

            if (valueReader == null)
            {
                throw new System.ArgumentNullException("valueReader");
            }

            this.keyWriter = keyWriter;
            this.keyReader = keyReader;
            this.valueWriter = valueWriter;
            this.valueReader = valueReader;
        }

        /// <summary>For values kept as text: each value is written as the text of a "Value" element.</summary>
        public KeyValueQueryStore(Func<TKey, string> keyWriter, Func<string, TKey> keyReader, Func<TValue, string> valueWriter, Func<string, TValue> valueReader)
            : this(keyWriter, keyReader, x => new XElement("Value", valueWriter(x)), x => valueReader(x.Value))
        {
        }

        #endregion

        #region Public Methods
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Clearing first means loading replaces the existing entries instead of merging with
            // them.
            this.Clear();

            var elements = element.Elements("KeyValuePair");
            foreach (var e in elements)
            {
                string key = null;
                // A pair without a "key" attribute is skipped. The key text is handed to
                // keyReader, which may throw, for example when IntParser gets non-numeric text.
                if (e.StoreChildAttribute("key", s => key = s))
                {
                    TKey lKey = this.keyReader(key);
                    var child = e.Elements().FirstOrDefault();
                    // A pair with no child element is skipped. Otherwise Dictionary.Add throws
                    // ArgumentException if the same key appears twice in the XML.
                    if (child != null)
                    {
                        this.Add(lKey, this.valueReader(child));
                    }
                }
            }
        }

        /// <summary>
        /// A missing key gets a new TValue() and is stored at once. For int values this means a
        /// first lookup adds 0 and returns it.
        /// </summary>
        public TValue GetOrCreateValue(TKey key)
        {
            TValue value;
            if (!this.TryGetValue(key, out value))
            {
                value = new TValue();
                this.Add(key, value);
            }

            return value;
        }

        /// <summary>
        /// The indexer adds a new key or overwrites an existing one, so SetValue never throws on
        /// duplicates.
        /// </summary>
        public void SetValue(TKey key, TValue value)
        {
            this[key] = value;
        }
        
        /// <summary>
        /// The output element is always named "KeyValueQueryStore". Callers that need another name
        /// pass it through the ToXElement extension overload used in FeatureUsage.
        /// </summary>
        public XElement ToXElement()
        {
            var element = new XElement("KeyValueQueryStore");
            foreach (var kvp in this)
            {
                var child = new XElement("KeyValuePair", this.keyWriter(kvp.Key).ToXAttribute("key"));
                child.Add(this.valueWriter(kvp.Value));
                element.Add(child);
            }

            return element;
        }
        #endregion
    }
}
