/*
 * Compares two object trees into a pair tree, under text-matching options for case, line endings
 * and spaces, and a filter that can exclude objects.
 */
using System.Collections.Generic;

namespace GarbeNix.CarbonFramework
{
    public interface IComparisonProvider
    {
        IFilterProvider FilterProvider { get; }

        bool IgnoreCase { get; set; }

        bool IgnoreLineEndings { get; set; }

        bool TrimSpaces { get; set; }

        ICarbonComparisonPair Compare(ICarbonObject leftObject, ICarbonObject rightObject);

        IEnumerable<ICarbonObject> GetValidChildren(ICarbonObject @object);

        bool ValuesAreEqual(string left, string right);
    }
}
