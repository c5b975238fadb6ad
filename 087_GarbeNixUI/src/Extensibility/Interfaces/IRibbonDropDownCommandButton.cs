using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a drop-down menu button interface for ribbon pages, with action-based items as opposed to the
    /// key-based simpler such button.
    /// </summary>
    public interface IRibbonDropDownCommandButton : IRibbonImageItem
    {
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        Func<IRibbonItemCollection<IRibbonDropDownCommandItem>> RetrieveItems { get; }
        string ToolTipText { get; }
    }
}
