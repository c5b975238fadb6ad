/*
 * Collections of option values of one type, looked up by element name; the non-generic base
 * exposes only that type, so callers can read it without knowing T.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public interface ITypedOptionCollection
    {
        Type ChildType { get; }
    }
    public interface ITypedOptionCollection<T> : ITypedOptionCollection
    {
        void Add(IOption<T> option);
        T this[[Localizable(false)] string elementName] { get; set; }
        Boolean ContainsOption([Localizable(false)] string elementName);
        Boolean TryGetOption([Localizable(false)] string elementName, out T value);
        /// <summary>
        /// Returns the dirty value rather than Value.
        /// </summary>
        Boolean TryGetOptionDirtyValue([Localizable(false)] string elementName, out T value);
        T GetDirtyValue([Localizable(false)] string elementName);
    }
}
