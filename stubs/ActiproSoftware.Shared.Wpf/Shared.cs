// Stand-in for Actipro's WPF shared library: ActiproSoftware.Windows.Extensions (colour extension methods) and
// ActiproSoftware.Windows.Themes.AssetResourceKeys (resource keys of the themed brushes).
using System.Windows;
using System.Windows.Media;

namespace ActiproSoftware.Windows.Extensions
{
    public static class ColorExtensions
    {
        /// <summary>A frozen solid brush of the colour.</summary>
        public static SolidColorBrush ToSolidColorBrush(this Color color)
        {
            var brush = new SolidColorBrush(color);
            brush.Freeze();
            return brush;
        }
    }
}

namespace ActiproSoftware.Windows.Themes
{
    public static class AssetResourceKeys
    {
        public static readonly ResourceKey HyperlinkForegroundNormalBrushKey =
            new ComponentResourceKey(typeof(AssetResourceKeys), "HyperlinkForegroundNormalBrushKey");
    }
}

namespace ActiproSoftware.Windows.Controls
{
    /// <summary>A decorator that draws a drop shadow around its child.</summary>
    public class DropShadowChrome : System.Windows.Controls.Decorator
    {
    }
}

namespace ActiproSoftware.Windows.Media
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Shared
{
    internal static class NamespaceAnchor
    {
    }
}
