/*
 * Holds option elements keyed by their ElementName and turns them into one XML element, with each
 * child's own XML preceded by a comment that carries its description. Loading walks the held
 * elements, not the XML, so only elements already added receive values and unknown XML is ignored.
 * Load warnings are collected at this level and merged with those of the children, and each child
 * warning is wrapped with this container's element name. Subclasses hook into Add through
 * ItemAdded. OptionsFileLoadWarning reports a settings file that could not be parsed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Options
{
    public class OptionContainer<T> : ICollection<T>, IXElementSerializable where T : IOptionElement
    {
        private readonly List<LoadWarning> _loadWarnings = new List<LoadWarning>();
        /// <summary>
        /// Keyed by each element's ElementName, so Add throws on a duplicate name, and Contains and
        /// Remove match by name, not by instance.
        /// </summary>
        private readonly Dictionary<string, T> _options = new Dictionary<string, T>();

        public OptionContainer(string elementName, string title, string description)
        {
            // Null and empty are both rejected with ArgumentNullException, for all three
            // arguments.
            if (string.IsNullOrEmpty(elementName))
            {
                throw new ArgumentNullException("elementName");
            }
            if (string.IsNullOrEmpty(title))
            {
                throw new ArgumentNullException("title");
            }
            if (string.IsNullOrEmpty(description))
            {
                throw new ArgumentNullException("description");
            }

            ElementName = elementName;
            Title = title;
            Description = description;
        }

        public IEnumerable<LoadWarning> LoadWarnings
        {
            get
            {
                // Evaluated lazily on each enumeration. This container's own warnings come first,
                // then every child's warnings, each wrapped by CreateParentWarning so that it is
                // tagged with this container's element name.
                return _loadWarnings.Concat(this.SelectMany(option => option.LoadWarnings.Select(warning => warning.CreateParentWarning(ElementName))));
            }
        }

        protected void AddCollectionLoadWarning(LoadWarning warning)
        {
            _loadWarnings.Add(warning);
        }

        #region XElement Serialization

        public XElement ToXElement()
        {
            var feature = new XElement(ElementName);
            
            // The spaces pad the description so that the comment text does not touch the comment
            // markers.
            this.Each(option => feature.Add(new XComment(" " + option.Description + " "),
                                            option.ToXElement()));

            return feature;
        }

        public void FromXElement(XElement element)
        {
            this.Each(option =>
                          {
                              // Descendants searches at any depth and takes the first match in
                              // document order; a child with no matching element keeps its current
                              // values.
                              var featureElement = element.Descendants(option.ElementName)
                                  .FirstOrDefault();
                              if (featureElement != null)
                              {
                                  option.FromXElement(featureElement);
                              }
                          });
        }

        #endregion

        #region IEnumerable

        public IEnumerator<T> GetEnumerator()
        {
            return _options.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _options.Values.GetEnumerator();
        }
        #endregion

        #region Indexers

        /// <summary>
        /// Throws KeyNotFoundException when no element with that name has been added.
        /// </summary>
        public T this[string elementName]
        {
            get { return _options[elementName]; }
        }

        #endregion

        #region Properties

        public string ElementName { get; private set; }

        public string Title { get; private set; }

        public string Description { get; private set; }

        #endregion


        #region ICollection Members

        protected virtual void ItemAdded(T item)
        {
        }

        public void Add(T item)
        {
            // The item is stored before ItemAdded runs, so a subclass hook already finds it in the
            // collection.
            _options.Add(item.ElementName, item);
            ItemAdded(item);
        }

        public void Clear()
        {
            // Only the elements are removed; warnings recorded through AddCollectionLoadWarning
            // stay.
            _options.Clear();
        }

        public bool Contains(T item)
        {
            return _options.ContainsKey(item.ElementName);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            _options.Values.CopyTo(array, arrayIndex);
        }

        public bool Remove(T item)
        {
            return _options.Remove(item.ElementName);
        }

        public int Count
        {
            get { return _options.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        #endregion
    }

    public class OptionsFileLoadWarning : LoadWarning
    {
        public OptionsFileLoadWarning(string featureTitle, string fileName)
        {
            if (string.IsNullOrEmpty(featureTitle))
            {
                throw new ArgumentNullException("featureTitle");
            }
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }
            FeatureTitle = featureTitle;
            FileName = fileName;
        }

        public string FeatureTitle { get; private set; }
        public string FileName { get; private set; }

        public override string ToString()
        {
            return string.Format(global::System.Globalization.CultureInfo.CurrentCulture,
                                 Resources.LoadWarning_FileCorrupt, FeatureTitle, FileName);
        }
    }

}
