/*
 * Recolors a Telerik theme in place toward the application theme's base color. The base color is
 * converted to hue, saturation and brightness once. Every setting in all repositories is then
 * visited: when RecolorImages is set, bitmaps, whether direct or inside a RadImageShape, are
 * passed to ChangeHue, and Color values are rebuilt around the base hue.
 */
using System;
using System.Drawing;
using System.Linq;
using GarbeNix.UI.Theming;
using Telerik.WinControls;

namespace GarbeNix.UI.Helper
{
    public static class ThemeHelper
    {
        public static void ModifyTelerikTheme(Telerik.WinControls.Theme telerikTheme, GarbeNix.UI.Theming.Theme alsavioTheme)
        {
            if (telerikTheme == null) { throw new ArgumentNullException("telerikTheme"); }
            if (alsavioTheme == null) { throw new ArgumentNullException("alsavioTheme"); }

            float baseH, baseS, baseB;
            ColorHelper.RgbToHsb(
                alsavioTheme.BaseColor.R,
                alsavioTheme.BaseColor.G,
                alsavioTheme.BaseColor.B,
                out baseH,
                out baseS,
                out baseB);

            foreach (var member in telerikTheme.Repositories.SelectMany(rep => rep.Settings))
            {
                if (alsavioTheme.RecolorImages)
                {
                    // ImageHandling
                    var image = member.Value as Bitmap;
                    if (image != null)
                    {
                        ImageHelper.ChangeHue(image, baseH, baseS, alsavioTheme.BrightnessMultiplier);
                    }
                    else
                    {
                        var member1 = member.Value as RadImageShape;
                        if (member1 != null)
                        {
                            var image1 = member1.Image as Bitmap;
                            if (image1 != null)
                            {
                                ImageHelper.ChangeHue(image1, baseH, baseS, alsavioTheme.BrightnessMultiplier);
                            }
                        }
                    }
                }

                // Did not notice any other color settings so far, but left this in
                if (member.Value is Color)
                {
                    var color = (Color) member.Value;

                    float h, s, b;
                    ColorHelper.RgbToHsb(color.R, color.G, color.B, out h, out s, out b);

                    // Colors with zero saturation (black, white, grays) are left as they are.
                    if (s > 0)
                    {
                        // The base hue replaces the hue, and saturation and brightness are scaled.
                        // For example, s 0.5 with base saturation 0.8 gives 0.4, and b 0.6 with
                        // multiplier 1.5 gives 0.9.
                        member.Value = ColorHelper.FromHsb(baseH, s*baseS, b*alsavioTheme.BrightnessMultiplier);
                    }
                }
            }
        }
    }
}
