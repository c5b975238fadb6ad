/*
 * Whether tooltip text is plain text or markup.
 */
namespace GarbeNix.UI.ToolTip
{
    internal enum ToolTipTextType
    {
        Text,
        Markup
    }
}
