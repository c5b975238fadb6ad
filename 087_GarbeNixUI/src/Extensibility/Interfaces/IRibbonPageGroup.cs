namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides an organized sectioning of ribbon items within a ribbon page. Fixed typing; does not implement <see cref="T:ICollection{T}"/>.
    /// </summary>
    public interface IRibbonPageGroup : IRibbonItem
    {
        /// <summary>
        /// One collection per control kind, since the group has fixed typing.
        /// </summary>
        IRibbonItemCollection<IRibbonButton> Buttons { get; }
        IRibbonItemCollection<IRibbonDropDownButton> DropDownButtons { get; }
        IRibbonItemCollection<IRibbonDropDownCommandButton> DropDownCommandButtons { get; }
        IRibbonItemCollection<IRibbonLabel> Labels { get; }
        IRibbonItemCollection<IRibbonSplitButton> SplitButtons { get; }
        IRibbonItemCollection<IRibbonToggleButton> ToggleButtons { get; }
    }
}
