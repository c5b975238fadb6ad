using System;
using System.Drawing;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides the common image methods and properties for ribbon items.
    /// </summary>
    public interface IRibbonImageItem : IRibbonControlItem, IDisposable
    {
        /// <summary>
        /// Large and small image variants for ribbon sizes.
        /// </summary>
        Image LargeImage { get; }
        Image SmallImage { get; }
    }
}
