/*
 * Decides whether a row of named column values passes a filter stored as XML. The constructor
 * parses the XML once into a descriptor collection and compiles it into a delegate over
 * DynamicCollectionWrapper. ValidateColumns wraps each row so that filter member names are looked
 * up as column keys. A filter with no conditions accepts every row.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.IO;
    using System.Xml.Linq;

    using GarbeNix.TaskFactory.CompositeFilterExtensions;

    public class CompositeFilterColumnValidator : IColumnValidator
    {
        /// <summary>
        /// Stays null when the document holds no conditions.
        /// </summary>
        readonly Func<DynamicCollectionWrapper<String, Object>, Boolean> _compiledFilter;

        public CompositeFilterColumnValidator(String serializedFilterColumns)
        {
            if (String.IsNullOrEmpty(serializedFilterColumns))
            {
                throw new ArgumentNullException("serializedFilterColumns");
            }
            // Contains conditions become regular-expression tests, because ignoreRegEx keeps its
            // default value.
            var compositeFilter = XDocument.Load(new StringReader(serializedFilterColumns)).GetFilterDescriptorCollection();

            if (compositeFilter.Count == 0)
            {
                return;
            }

            _compiledFilter = compositeFilter.GetFilter<DynamicCollectionWrapper<String, Object>>();
            
        }

        public Boolean ValidateColumns(ICollection<KeyValuePair<String, Object>> columns)
        {
            if (_compiledFilter == null)
            {
                return true;
            }
            return _compiledFilter(new DynamicCollectionWrapper<String, Object>(columns));
        }
    }
}
