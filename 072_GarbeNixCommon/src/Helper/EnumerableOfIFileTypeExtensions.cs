using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Interfaces;

namespace GarbeNix.Common.Helper
{
    public static class EnumerableOfIFileTypeExtensions
    {
        /// <summary>
        /// Builds a file dialog filter: "All supported file types" (when more than one type), one
        /// entry per type, then "All files".
        /// </summary>
        public static string GetFilter(this IEnumerable<IFileType> fileTypes)
        {
            if (fileTypes == null)
            {
                throw new ArgumentNullException("fileTypes");
            }

            var types = fileTypes.ToList();
            var parts = new List<string>();
            if (types.Count > 1)
            {
                var all = string.Join(";", types.Select(t => "*." + t.Extension));
                parts.Add(string.Format(CultureInfo.CurrentCulture, "{0} ({1})|{1}", Resources.EnumerableOfIFileTypeExtensions_All_supported_file_types, all));
            }

            parts.AddRange(types.Select(t => string.Format(CultureInfo.CurrentCulture, "{0} (*.{1})|*.{1}", t.Title, t.Extension)));
            parts.Add(Resources.EnumerableOfIFileTypeExtensions_All_files + " (*.*)|*.*");
            return string.Join("|", parts);
        }
    }
}
