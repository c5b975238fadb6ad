using System;
using System.Drawing;

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Colour arithmetic for the controls. Amounts are out of 255; hue, saturation and brightness
    /// are fractions from 0 to 1 (HSB as in HSV: brightness is the largest channel).
    /// </summary>
    public static class ColorHelper
    {
        /// <summary>
        /// Moves the colour towards black by amount/255.
        /// </summary>
        public static Color Darken(this Color color, int amount)
        {
            return MergeTo(color, Color.Black, amount);
        }

        /// <summary>
        /// Moves the colour towards white by amount/255.
        /// </summary>
        public static Color Lighten(this Color color, int amount)
        {
            return MergeTo(color, Color.White, amount);
        }

        /// <summary>
        /// Mixes amount/255 of the target into the colour; the result is opaque.
        /// </summary>
        public static Color MergeTo(this Color color, Color target, int amount)
        {
            return Color.FromArgb(255, Mix(color.R, target.R, amount), Mix(color.G, target.G, amount), Mix(color.B, target.B, amount));
        }

        /// <summary>
        /// Mixes amount/255 of the target into the colour, alpha included.
        /// </summary>
        public static Color MergeToArgb(this Color color, Color target, int amount)
        {
            return Color.FromArgb(Mix(color.A, target.A, amount), Mix(color.R, target.R, amount), Mix(color.G, target.G, amount), Mix(color.B, target.B, amount));
        }

        /// <summary>
        /// Scales the colour's saturation by the factor: 0 gives the grey of the same brightness.
        /// </summary>
        public static Color Saturate(this Color color, float factor)
        {
            float hue, saturation, brightness;
            RgbToHsb(color.R, color.G, color.B, out hue, out saturation, out brightness);
            Color result = FromHsb(hue, saturation * factor, brightness);
            return Color.FromArgb(color.A, result);
        }

        public static Color FromHsb(float hue, float saturation, float brightness)
        {
            hue = Clamp(hue);
            saturation = Clamp(saturation);
            brightness = Clamp(brightness);
            if (saturation <= 0f)
            {
                int grey = ToByte(brightness);
                return Color.FromArgb(grey, grey, grey);
            }

            float sector = (hue >= 1f ? 0f : hue) * 6f;
            int index = (int)Math.Floor(sector);
            float fraction = sector - index;
            float p = brightness * (1f - saturation);
            float q = brightness * (1f - saturation * fraction);
            float t = brightness * (1f - saturation * (1f - fraction));
            switch (index)
            {
                case 0: return Color.FromArgb(ToByte(brightness), ToByte(t), ToByte(p));
                case 1: return Color.FromArgb(ToByte(q), ToByte(brightness), ToByte(p));
                case 2: return Color.FromArgb(ToByte(p), ToByte(brightness), ToByte(t));
                case 3: return Color.FromArgb(ToByte(p), ToByte(q), ToByte(brightness));
                case 4: return Color.FromArgb(ToByte(t), ToByte(p), ToByte(brightness));
                default: return Color.FromArgb(ToByte(brightness), ToByte(p), ToByte(q));
            }
        }

        public static void RgbToHsb(int red, int green, int blue, out float hue, out float saturation, out float brightness)
        {
            float r = red / 255f, g = green / 255f, b = blue / 255f;
            float max = Math.Max(r, Math.Max(g, b));
            float min = Math.Min(r, Math.Min(g, b));
            float delta = max - min;
            brightness = max;
            saturation = max <= 0f ? 0f : delta / max;
            if (delta <= 0f)
            {
                hue = 0f;
                return;
            }

            float h;
            if (max == r)
            {
                h = (g - b) / delta;
            }
            else if (max == g)
            {
                h = 2f + (b - r) / delta;
            }
            else
            {
                h = 4f + (r - g) / delta;
            }

            h /= 6f;
            hue = h < 0f ? h + 1f : h;
        }

        private static float Clamp(float value)
        {
            return value < 0f ? 0f : (value > 1f ? 1f : value);
        }

        private static int Mix(int from, int to, int amount)
        {
            amount = Math.Max(0, Math.Min(255, amount));
            return (from * (255 - amount) + to * amount) / 255;
        }

        private static int ToByte(float value)
        {
            return (int)Math.Round(Clamp(value) * 255f);
        }
    }
}
