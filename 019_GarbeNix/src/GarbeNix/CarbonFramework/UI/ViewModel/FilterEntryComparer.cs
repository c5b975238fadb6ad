/*
 * Orders filter entries by object type name, then by property key name, then puts persistent
 * entries before non-persistent ones; null entries and empty names sort last.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    internal class FilterEntryComparer : IComparer<FilterEntry>
    {
        [SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "1",
            Justification = "False positive")]
        [SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "False positive")]
        public int Compare(FilterEntry x, FilterEntry y)
        {
            // Boolean.Equals here resolves to the static object.Equals(object, object), so this is
            // a reference null test that never calls into FilterEntry.
            var xNull = Boolean.Equals(x, null);
            var yNull = Boolean.Equals(y, null);
            // Nulls go after everything else, and two nulls compare equal.
            if(xNull)
            {
                if(!yNull)
                {
                    return 1;
                }
                return 0;
            }

            if(yNull)
            {
                return -1;
            }

            var retVal = CompareStrings(x.ObjectTypeName, y.ObjectTypeName);
            if(retVal != 0)
            {
                return retVal;
            }

            retVal = CompareStrings(x.PropertyKeyName, y.PropertyKeyName);
            if(retVal != 0)
            {
                return retVal;
            }            

            // When type and property names tie, a persistent entry sorts ahead of a non-persistent
            // one; for example, two entries for the same type and key with IsPersistent true and
            // false give -1.
            if(x.IsPersistent && !y.IsPersistent)
            {
                return -1;
            }

            if(y.IsPersistent && !x.IsPersistent)
            {
                return 1;
            }

            return 0;
        }

        private static int CompareStrings(string x, string y)
        {
            // Null and empty are treated alike and placed after any non-empty string; otherwise
            // ordinal comparison makes case matter, so "B" sorts before "a".
            var xNull = String.IsNullOrEmpty(x);
            var yNull = String.IsNullOrEmpty(y);
            if(xNull)
            {
                if(!yNull)
                {
                    return 1;
                }
                return 0;
            }

            if(yNull)
            {
                return -1;
            }

            return String.CompareOrdinal(x, y);
        }
    }
}
