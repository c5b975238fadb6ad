/*
 * Checks a file's loaded properties against filter rules parsed from an XML string, which become a
 * CompositeFilter over FilePropertiesBase.
 */
using System;
using System.IO;
using System.Xml.Linq;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.FileGateway
{
    public class FilePropertiesValidator : CompositeFilterValidator
    {
        private readonly CompositeFilter<FilePropertiesBase> _filter;

        public FilePropertiesValidator(string serializedFilterColumns)
        {
            if (string.IsNullOrEmpty(serializedFilterColumns))
            {
                throw new ArgumentNullException("serializedFilterColumns");
            }

            var doc = XDocument.Load(new StringReader(serializedFilterColumns));
            var filters = doc.GetFilterDescriptorCollection(false);

            // When the XML yields no descriptors, _filter stays null and ValidateFile accepts
            // every file.
            if (filters.Count == 0)
            {
                return;
            }

            _filter = new CompositeFilter<FilePropertiesBase>(filters);
        }

        public bool ValidateFile(FilePropertiesBase file)
        {
            if (_filter == null)
            {
                //No filter, all files are valid.
                return true;
            }

            // LoadProperties must run on the file first, or the rules see default values such as
            // NumberOfRows 0.
            return _filter.IsValid(file);
        }
    }
}
