/*
 * Pairs a starting line index with a list of types, copied into a new list at construction so
 * later changes to the source sequence don't affect it; null types throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    internal class FileSection {
        public FileSection(int startingLineIndex, IEnumerable<Type> types) {
            if (types == null) {
                throw new ArgumentNullException(nameof(types));
            }

            StartingLineIndex = startingLineIndex;
            Types = Enumerable.ToList(types);
        }

        public int StartingLineIndex { get; }
        public IList<Type> Types { get; }
    }
}
