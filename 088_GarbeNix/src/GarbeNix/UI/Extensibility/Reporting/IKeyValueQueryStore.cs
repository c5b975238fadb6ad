/*
 * Contract for an XElement-serializable key/value store that is read with get-or-create, written
 * with SetValue and emptied with Clear.
 */
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Extensibility.Reporting
{
    public interface IKeyValueQueryStore<in TKey, TValue> : IXElementSerializable
    {
        void Clear();

        TValue GetOrCreateValue(TKey key);

        void SetValue(TKey key, TValue value);
    }
}
