/*
 * Builds a list of provider entries from the ADO.NET provider factories registered for the
 * process, with one entry for each registered factory that has usable values.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.AssetGatherers;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class ProviderEntryHelper</summary>
    public static class ProviderEntryHelper
    {
        /// <summary>Gets the provider entries.</summary>
        /// <returns>GarbeNix.LegiTest.Core.AssetGatherers.ProviderEntry[].</returns>
        public static ProviderEntry[] GetProviderEntries()
        {
            var providerList = new List<ProviderEntry>();

            DbProviderFactories.GetFactoryClasses()
                               .Rows
                               .OfType<DataRow>()
                               .Each(
                                   row =>
                                       {
                                           // In the factory table, column 0 is the display name
                                           // and column 2 is the invariant name, so typeName
                                           // receives the invariant name. DBNull values turn into
                                           // null through the as casts.
                                           var name = row[0] as string;
                                           var typeName = row[2] as string;
                                           // Rows where either value is null, empty or whitespace
                                           // are skipped.
                                           if (string.IsNullOrWhiteSpace(name) || string.IsNullOrWhiteSpace(typeName))
                                           {
                                               return;
                                           }

                                           providerList.Add(new ProviderEntry(name, typeName));
                                       });

            return providerList.ToArray();
        }
    }
}
