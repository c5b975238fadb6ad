/*
 * Tests a loaded FilePropertiesBase against composite filters parsed from serialized XML. Also
 * defines the generic matcher that both this validator and the column validator use. The matcher
 * compiles the filters once into a predicate and reuses it for every check.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using System.Xml.Linq;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.FileGateway
{
    public class FilePropertiesValidator : IFilePropertiesValidator
    {
        private readonly CompositeFilterMatcher<FilePropertiesBase> _matcher;

        public FilePropertiesValidator(string serializedFilterColumns)
        {
            if (string.IsNullOrEmpty(serializedFilterColumns))
            {
                throw new ArgumentNullException("serializedFilterColumns");
            }

            var filterRoot = XDocument.Load(new StringReader(serializedFilterColumns));
            var filters = filterRoot.GetFilterDescriptorCollection();

            // An empty filter set leaves the matcher null, and ValidateFile then accepts every
            // file.
            if (filters.Count == 0)
            {
                return;
            }

            _matcher = new CompositeFilterMatcher<FilePropertiesBase>(filters);
        }

        public bool ValidateFile(FilePropertiesBase file)
        {
            if (_matcher == null)
            {
                return true;
            }

            return _matcher.IsMatch(file);
        }
    }

    class CompositeFilterMatcher<T>
    {
        private readonly Func<T, bool> _filter;

        public CompositeFilterMatcher(CompositeFilterDescriptorCollection filters)
        {
            if (filters == null)
            {
                throw new ArgumentNullException("filters");
            }

            // The predicate is built once in the constructor, so each IsMatch call only invokes
            // it.
            _filter = filters.GetFilter<T>();
        }

        public bool IsMatch(T o)
        {
            return _filter.Invoke(o);
        }
    }
}
