namespace GarbeNix.UI.ToolTip
{
    /// <summary>
    /// Provides a means of segmenting the main types of tooltips into categories, mainly for purposes of color selection.
    /// </summary>
    public enum ToolTipType
    {
        /// <summary>
        /// Categories used to choose tooltip colors.
        /// </summary>
        Blank,
        Info,
        Question,
        Warning,
        Error
    }
}
