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

namespace ActiproSoftware.Windows.Extensions
{
    /// <summary>Moves an element by an offset through its render transform.</summary>
    public static class UIElementExtensions
    {
        public static void Translate(this System.Windows.UIElement element, double x, double y)
        {
            if (element == null) throw new System.ArgumentNullException("element");
            var transform = element.RenderTransform as System.Windows.Media.TranslateTransform;
            if (transform == null) element.RenderTransform = transform = new System.Windows.Media.TranslateTransform();
            transform.X += x;
            transform.Y += y;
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
