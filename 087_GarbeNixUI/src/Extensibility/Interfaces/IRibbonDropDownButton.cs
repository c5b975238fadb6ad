using System;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a drop-down menu button interface for ribbon pages.
    /// </summary>
    public interface IRibbonDropDownButton : IRibbonControlItem
    {
        /// <summary>
        /// Items are looked up by key, and SelectedItemKey names one of them.
        /// </summary>
        IRibbonItemCollection<IRibbonDropDownItem> Items { get; }
        string SelectedItemKey { get; set; }
        /// <summary>
        /// Called with the newly chosen item.
        /// </summary>
        Action<IRibbonDropDownItem> StateChangeAction { get; }
        string ToolTipText { get; }
    }
}
