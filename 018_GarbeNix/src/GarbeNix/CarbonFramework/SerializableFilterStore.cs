/*
 * Converts the store's four kinds of filter state (global property exclusions, object type
 * exclusions, per-type property and name exclusions, and path filters) to and from one XML
 * element. ToXElement writes every section, even an empty one, under a PersistentFilterSet root.
 * FromXElement finds each section by name, so section order and outer case don't matter, and skips
 * any that are absent. It adds to whatever the store already holds and does not clear it first, so
 * loading into a non-empty store merges the two.
 */
namespace GarbeNix.CarbonFramework
{
    using System;
    using System.Linq;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    /// <summary>
    /// The Serializable Filter Store
    /// </summary>
    public class SerializableFilterStore : FilterStore, IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableFilterStore"/> class.
        /// </summary>
        public SerializableFilterStore()
        {
        }

        /// <summary>
        /// Load From a Persistent State
        /// </summary>
        /// <param name="element">The element used as the persistent State</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="element" />is a null reference.</exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Matches on LocalName with OrdinalIgnoreCase, so a namespace prefix or different
            // casing on the section name is accepted; only the first matching section is read.
            var gpeElementCollection = element.Elements().FirstOrDefault(x => x.Name.LocalName.Equals("GlobalPropertyExclusions", StringComparison.OrdinalIgnoreCase));

            if (gpeElementCollection != null)
            {
                gpeElementCollection.Elements().Each(e => e.StoreChildAttribute("propertyKey", x => this.PropertyExclusions.Add(x)));
            }

            var oeElementCollection = element.Elements().FirstOrDefault(x => x.Name.LocalName.Equals("ObjectExclusions", StringComparison.OrdinalIgnoreCase));

            if (oeElementCollection != null)
            {
                oeElementCollection.Elements().Each(e => e.StoreChildAttribute("objectTypeName", x => this.ObjectExclusions.Add(x)));
            }

            var oseElementCollection = element.Elements().FirstOrDefault(x => x.Name.LocalName.Equals("ObjectSpecificExclusions", StringComparison.OrdinalIgnoreCase));

            if (oseElementCollection != null)
            {
                this.ReadObjectSpecificExclusions(oseElementCollection);
            }

            var pfElementCollection = element.Elements().FirstOrDefault(x => x.Name.LocalName.Equals("PathFilters", StringComparison.OrdinalIgnoreCase));

            if (pfElementCollection != null)
            {
                // Each child element of PathFilters becomes one entry, whatever its element name.
                var pfItems = pfElementCollection.Elements().Select(e => new PathFilterEntry(e));

                foreach (var filter in pfItems)
                {
                    // The entry serves as its own key, so an entry equal to one already stored is
                    // assigned through the indexer rather than added alongside it.
                    this.PathFilters[filter] = filter;
                }
            }
        }

        /// <summary>
        /// Stores the state as a XML Element
        /// </summary>
        /// <returns>The XML Element containing all of the current filter information</returns>
        public XElement ToXElement()
        {
            // Global Property Exclusions
            var gpeCollectionElement = new XElement("GlobalPropertyExclusions");
            this.PropertyExclusions.Each(x => gpeCollectionElement.Add(new XElement("GlobalPropertyExclusion", x.ToXAttribute("propertyKey"))));

            // Object Property Exclusions
            var oeCollectionElement = new XElement("ObjectExclusions");
            this.ObjectExclusions.Each(x => oeCollectionElement.Add(new XElement("ObjectExclusion", x.ToXAttribute("objectTypeName"))));

            // Object Specific Exclusions
            const string OptionKey = "key";
            // The "key" attribute name written here must match the literal "key" that
            // ReadObjectSpecificExclusions reads back.
            var oseCollectionElement = new XElement("ObjectSpecificExclusions");
            foreach (var exclusion in this.ExclusionsByType)
            {
                var ose = new XElement("ObjectSpecificExclusion", exclusion.Key.ToXAttribute("objectTypeName"));
                var propertyExclusionsElement = new XElement("PropertyExclusions");
                exclusion.Value.PropertyNames.Each(x => propertyExclusionsElement.Add(new XElement("Property", x.ToXAttribute(OptionKey))));
                var nameExclusionsElement = new XElement("NameExclusions");
                exclusion.Value.ObjectNames.Each(x => nameExclusionsElement.Add(new XElement("Name", x.ToXAttribute(OptionKey))));
                // Both sub-elements are written even when a type has no property or name
                // exclusions, so the reader always finds them.
                ose.Add(new object[] { propertyExclusionsElement, nameExclusionsElement });
                oseCollectionElement.Add(ose);
            }

            // Path Filters
            var pfCollectionElement = new XElement("PathFilters");
            // Each path filter serialises itself; FromXElement rebuilds them through the
            // PathFilterEntry element constructor.
            this.PathFilters.Values.Each(x => pfCollectionElement.Add(x.ToXElement()));

            // Named Filter
            return new XElement("PersistentFilterSet", new object[] { oeCollectionElement, gpeCollectionElement, oseCollectionElement, pfCollectionElement });
        }

        /// <summary>
        /// Reads the object specific exclusions.
        /// </summary>
        /// <param name="objectSpecificExclusions">The object specific exclusions.</param>
        private void ReadObjectSpecificExclusions(XContainer objectSpecificExclusions)
        {
            // Unlike the top-level sections, the inner names PropertyExclusions, NameExclusions,
            // Property and Name are matched with exact case.
            foreach (var objectSpecificExclusion in objectSpecificExclusions.Elements())
            {
                var objectTypeName = objectSpecificExclusion.GetChildAttributeValue("objectTypeName");

                // An entry whose objectTypeName is missing or empty is skipped whole, along with
                // any property or name exclusions inside it.
                if (string.IsNullOrEmpty(objectTypeName))
                {
                    continue;
                }

                var filterSet = new FilterObjectSet();
                // The set is registered before it is filled, so the lambdas below add straight
                // into the stored instance.
                this.ExclusionsByType.Add(objectTypeName, filterSet);

                var propertyExclusions = objectSpecificExclusion.Element("PropertyExclusions");
                var nameExclusions = objectSpecificExclusion.Element("NameExclusions");

                // Either sub-element may be absent; the type is still registered, with an empty
                // set for the missing part.
                if (propertyExclusions != null)
                {
                    propertyExclusions.Elements("Property").Each(e => e.StoreChildAttribute("key", x => filterSet.PropertyNames.Add(x)));
                }

                if (nameExclusions != null)
                {
                    nameExclusions.Elements("Name").Each(e => e.StoreChildAttribute("key", x => filterSet.ObjectNames.Add(x)));
                }
            }
        }
    }
}
