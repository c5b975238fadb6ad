/*
 * Specializes KeyValueQueryStore for values that serialize themselves.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.ComponentModel;

    using GarbeNix.Common.Serialization;

    [Localizable(false)]
    internal class SerializableValueKeyValueQueryStore<TKey, TValue> : KeyValueQueryStore<TKey, TValue>
        where TValue : IXElementSerializable, new()
    {
        #region Constructors and Destructors
        /// <summary>
        /// Values are written by their own ToXElement. They are read back by creating a new
        /// TValue() and calling FromXElement on the pair's first child element.
        /// </summary>
        public SerializableValueKeyValueQueryStore(Func<TKey, string> keyWriter, Func<string, TKey> keyReader)
            : base(
                keyWriter,
                keyReader,
                x => x.ToXElement(),
                x =>
                    {
                        var value = new TValue();
                        value.FromXElement(x);
                        return value;
                    })
        {
        }
        #endregion
    }
}
