// Stand-in for the Telerik UI for WPF theming API (StyleManager, Theme, Windows8Theme, Office_BlackTheme).
// Themes hold no styles here: the stock WPF look is used.
using System.Windows;

namespace Telerik.Windows.Controls
{
    public class Theme
    {
    }

    public class Windows8Theme : Theme
    {
    }

    public class Office_BlackTheme : Theme
    {
    }

    public static class StyleManager
    {
        /// <summary>The theme every Telerik control uses unless one is set on it.</summary>
        public static Theme ApplicationTheme { get; set; }

        public static readonly DependencyProperty ThemeProperty = DependencyProperty.RegisterAttached(
            "Theme", typeof(Theme), typeof(StyleManager), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        public static Theme GetTheme(DependencyObject element)
        {
            return (Theme)element.GetValue(ThemeProperty);
        }

        public static void SetTheme(DependencyObject element, Theme value)
        {
            element.SetValue(ThemeProperty, value);
        }
    }
}
