using System;
using System.Collections.Generic;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides an action-based drop-down menu item for ribbon drop-down buttons.
    /// </summary>
    public interface IRibbonDropDownCommandItem : IRibbonImageItem, ICollection<IRibbonDropDownCommandItem>
    {
        /// <summary>
        /// Items are also collections of themselves, which allows nested submenus.
        /// </summary>
        Action Execute { get; }
    }
}
