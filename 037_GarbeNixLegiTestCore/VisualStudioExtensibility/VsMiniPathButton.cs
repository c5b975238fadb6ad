using System.Windows.Controls;

namespace GarbeNix.UI.VisualStudioExtensibility.Controls
{
    /// <summary>
    /// The small flat button the editors place above their content (run query, pop out, OK/Cancel).
    /// </summary>
    public class VsMiniPathButton : Button
    {
        public VsMiniPathButton()
        {
            Padding = new System.Windows.Thickness(4, 1, 4, 1);
            MinWidth = 22;
        }
    }
}
