/*
 * Marks or picks schema differences and entries using a list of root filters. The first overload
 * changes each difference in place. It records the first filter that matches it and, when
 * applySelected is set, a selection flag derived from the mode. The second overload leaves its
 * entries untouched and returns a new list of those the mode keeps.
 */
using System.Collections.Generic;
using System.Linq;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Filtering
{
    public static class FilterApplicator
    {
        public static void ApplyFilters(
            IList<SchemaDifference> differenceList,
            IEnumerable<RootFilter> filterList,
            FilterApplicationMode filterMode,
            bool applySelected)
        {
            if (differenceList == null)
            {
                throw new System.ArgumentNullException("differenceList");
            }
            var filters = new List<RootFilter>(filterList);

            foreach (var diff in differenceList)
            {
                var matched = false;
                // Filters are tried in list order and the first match wins, so the order decides
                // which filter lands in MatchingFilter.
                foreach (var filter in filters)
                {
                    if (filter != null && filter.Matches(diff))
                    {
                        if (applySelected)
                        {
                            // Under IncludeOnlyMatchingObjects a match selects the difference and
                            // a miss deselects it; any other mode does the reverse, and with
                            // applySelected false IsSelected keeps its earlier value.
                            diff.IsSelected = filterMode == FilterApplicationMode.IncludeOnlyMatchingObjects;
                        }

                        diff.MatchingFilter = filter;
                        diff.IsFiltered = true;
                        matched = true;
                        break;
                    }
                }
                if (!matched)
                {
                    if (applySelected)
                    {
                        diff.IsSelected = filterMode != FilterApplicationMode.IncludeOnlyMatchingObjects;
                    }

                    // Clearing these resets a difference that an earlier call had marked as
                    // matched.
                    diff.MatchingFilter = null;
                    diff.IsFiltered = false;
                }
            }
        }

        public static IEnumerable<SysEntry> ApplyFilters(
            IEnumerable<SysEntry> entryList,
            IList<RootFilter> filterList,
            FilterApplicationMode filterMode)
        {
            if (entryList == null)
            {
                throw new System.ArgumentNullException("entryList");
            }
            var retList = new List<SysEntry>();

            var include = filterMode == FilterApplicationMode.IncludeOnlyMatchingObjects;

            foreach (var entry in entryList)
            {
                // An entry is kept when its match result equals the mode test, so an empty filter
                // list keeps nothing under IncludeOnlyMatchingObjects and keeps everything under
                // any other mode.
                var match = filterList.Any(f => f.Matches(entry));
                if (match && include)
                {
                    retList.Add(entry);
                }
                if (!match && !include)
                {
                    retList.Add(entry);
                }
            }
            return retList;
        }
    }
}
