using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// The helpers that the shell's generated RDLOM extractors call on their base.
    /// </summary>
    public abstract partial class RdlomExtractBase
    {
        /// <summary>
        /// Reads a report item with the extractor of its own class when the item is a <typeparamref name="T"/>.
        /// </summary>
        protected static void TryConvertAndProcess<T>(ref ReportItem originalObject, ICarbonObject carbonObject, CarbonConverter<T> converter, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            where T : ReportItem
        {
            var item = originalObject as T;
            if (item != null)
            {
                converter(item, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
            }
        }

        /// <summary>
        /// Creates a collection whose items are read by a converter that takes the item, its node, its index and the count.
        /// </summary>
        protected static void CreateCollection<T>(IEnumerable<T> originalObject, ICarbonObject parentCarbon, Func<T, ICarbonObject, int, int, ICarbonObject> converter, Func<T, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection(originalObject, parentCarbon, (x, node, f, r, rr, index, count) => converter(x, node, index, count), nameProvider, filterProvider, reporter, referenceResolver);
        }
    }
}
