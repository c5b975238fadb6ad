/*
 * Decides whether one row of named values passes a set of composite filters read from serialized
 * XML. The constructor parses the XML once and builds a matcher. Each ValidateColumns call wraps
 * the row so the filters can read its values by member name. An empty filter set lets every row
 * pass.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.FileGateway
{
    public class CompositeFilterColumnValidator : IColumnValidator
    {
        private readonly CompositeFilterMatcher<DynamicCollectionWrapper<string, object>> _matcher;

        public CompositeFilterColumnValidator(string serializedFilterColumns)
        {
            if (string.IsNullOrEmpty(serializedFilterColumns))
            {
                throw new ArgumentNullException("serializedFilterColumns");
            }

            var filterRoot = XDocument.Load(new StringReader(serializedFilterColumns));
            var filters = filterRoot.GetFilterDescriptorCollection();

            // With no filters the matcher stays null, and ValidateColumns treats that as
            // accept-all.
            if (filters.Count == 0)
            {
                return;
            }

            _matcher = new CompositeFilterMatcher<DynamicCollectionWrapper<string, object>>(filters);
        }

        public bool ValidateColumns(ICollection<KeyValuePair<string, object>> columns)
        {
            if (_matcher == null)
            {
                return true;
            }
            
            var matchableRow = new DynamicCollectionWrapper<string, object>(columns);
            return _matcher.IsMatch(matchableRow);
        }
    }
}
