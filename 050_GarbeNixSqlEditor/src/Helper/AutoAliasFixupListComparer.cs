/*
 * Orders pairs of a text snapshot range and a string by where each range starts, so a list sorted
 * with it follows document order. A null entry on either side throws instead of being ordered.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Collections.Generic;

namespace GarbeNix.SqlEditor.Helper
{
    internal sealed class AutoAliasFixupListComparer : IComparer<PairedEntry<ActiproSoftware.Text.TextSnapshotRange, string>>
    {
        int IComparer<PairedEntry<ActiproSoftware.Text.TextSnapshotRange, string>>.Compare(PairedEntry<ActiproSoftware.Text.TextSnapshotRange, string> x, PairedEntry<ActiproSoftware.Text.TextSnapshotRange, string> y)
        {
            if (x == null)
            {
                throw new ArgumentNullException("x");
            }

            if (y == null)
            {
                throw new ArgumentNullException("y");
            }

            return x.Entry.StartOffset.CompareTo(y.Entry.StartOffset);
        }
    }
}
