using System.Drawing;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Theming
{
    /// <summary>
    /// The colour theme of the controls: a base colour, a brightness multiplier applied to it, and
    /// whether images are recoloured to the base hue.
    /// </summary>
    public class Theme
    {
        public Theme(Color baseColor, float brightnessMultiplier, bool recolorImages)
        {
            this.BaseColor = baseColor;
            this.BrightnessMultiplier = brightnessMultiplier;
            this.RecolorImages = recolorImages;
        }

        public Color BaseColor { get; private set; }

        public float BrightnessMultiplier { get; private set; }

        /// <summary>
        /// The base colour with its brightness scaled by the multiplier.
        /// </summary>
        public Color EffectiveBaseColor
        {
            get
            {
                float hue, saturation, brightness;
                ColorHelper.RgbToHsb(BaseColor.R, BaseColor.G, BaseColor.B, out hue, out saturation, out brightness);
                return ColorHelper.FromHsb(hue, saturation, brightness * BrightnessMultiplier);
            }
        }

        public bool RecolorImages { get; private set; }
    }

    /// <summary>
    /// Holds the theme the controls draw with.
    /// </summary>
    public static class ThemeManager
    {
        private static Theme _currentTheme = new Theme(Color.FromArgb(0, 130, 164), 1f, false);

        public static Theme CurrentTheme
        {
            get { return _currentTheme; }
            set { _currentTheme = value ?? _currentTheme; }
        }
    }
}
