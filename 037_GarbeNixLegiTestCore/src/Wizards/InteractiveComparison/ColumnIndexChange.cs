/*
 * Describes one column moving from an old index to a new index under a new name, and rewrites list
 * entries that point at a moved column. RemapColumnEntries reads each entry's index through
 * sideSelector and, for every entry whose index equals a change's OldIndex, puts the entry built
 * by changeFactory into the same position of the caller's list.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    public class ColumnIndexChange
    {
        private readonly string mNewColumnName;
        public int OldIndex { get; }
        public int NewIndex { get; }

        public string NewColumnName
        {
            get { return mNewColumnName; }
        }

        public ColumnIndexChange(int oldIndex, int newIndex, string newColumnName)
        {
            OldIndex = oldIndex;
            NewIndex = newIndex;
            mNewColumnName = newColumnName;
        }

        public static void RemapColumnEntries<T>(IList<T> targetList, IEnumerable<ColumnIndexChange> changes, Func<T, int> sideSelector, Func<T, int, string,T> changeFactory)
        {
            if (targetList == null)
                throw new ArgumentNullException("targetList");

            if (changes == null)
                throw new ArgumentNullException("changes");

            if (sideSelector == null)
                throw new ArgumentNullException("sideSelector");

            if (changeFactory == null)
                throw new ArgumentNullException("changeFactory");

            // Changes are matched against this snapshot, not the list being rewritten. So a swap
            // of 0→1 and 1→0 moves each entry once: an entry at 0 becomes 1, and the second change
            // still sees its old 0.
            var copy = new List<T>(targetList);

            foreach (var change in changes)
            {
                for (var i = 0; i < copy.Count; i++)
                {
                    var element = copy[i];
                    var side = sideSelector(element);

                    // Entries matching no change keep their original value.
                    if (side != change.OldIndex) continue;

                    var newElement = changeFactory(element, change.NewIndex,change.NewColumnName);
                    // The write goes to position i, so the list and its snapshot stay aligned. If
                    // two changes share an OldIndex, the later one in the sequence wins.
                    targetList[i] = newElement;
                }
            }
        }
    }
}
