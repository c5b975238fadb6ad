using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// The entries that one scanned definition references, in the order they were found.
    /// </summary>
    internal sealed class ObjectReferenceList : IEnumerable<SysEntry>
    {
        private readonly List<SysEntry> _references = new List<SysEntry>();
        private readonly HashSet<SysEntry> _lookup = new HashSet<SysEntry>();

        public ObjectReferenceList(SysEntry entry)
        {
            Entry = entry;
        }

        /// <summary>
        /// The entry whose definition holds the references.
        /// </summary>
        public SysEntry Entry { get; private set; }

        public bool Contains(SysEntry entry)
        {
            return _lookup.Contains(entry);
        }

        public void AddEntry(SysEntry entry)
        {
            if (_lookup.Add(entry))
            {
                _references.Add(entry);
            }
        }

        public IEnumerator<SysEntry> GetEnumerator()
        {
            return _references.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.CurrentCulture, Strings.ObjectReferenceList_References_for__0_, Entry.ObjectName);
        }
    }
}
