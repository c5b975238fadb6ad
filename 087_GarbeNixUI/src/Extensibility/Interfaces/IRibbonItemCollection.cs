using System.Collections.Generic;
using System.ComponentModel;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a specialized collection for ribbon items, implementing <see cref="ICollection{T}"/>.
    /// </summary>
    /// <typeparam name="T">The type of items stored in this collection.</typeparam>
    public interface IRibbonItemCollection<T> : ICollection<T>
        where T : IRibbonItem
    {
        /// <summary>
        /// Gets the item with the associated key.
        /// </summary>
        /// <param name="key">The key whose associated item is to be retrieved.</param>
        /// <returns>The item with the associated key.</returns>
        T this[[Localizable(false)] string key] { get; }
    }
}
