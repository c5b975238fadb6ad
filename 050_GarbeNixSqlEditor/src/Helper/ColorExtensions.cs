/*
 * Returns a copy of a WPF color with its alpha replaced by a 0–1 fraction.
 */
using System;
using System.Windows.Media;

namespace GarbeNix.SqlEditor.Helper
{
    public static class ColorExtensions
    {
        private static float Clamp(float value, float min, float max)
        {
            return Math.Max(Math.Min(max, value), min);
        }

        public static Color ToTransparent(this Color source, float alpha)
        {
            // Alpha is clamped to 0..1, then scaled and truncated to a byte; e.g. 0.5 gives 127
            // and 1.5 gives 255.
            return Color.FromArgb((byte)(Clamp(alpha, 0f, 1f) * 255), source.R, source.G, source.B);
        }
    }
}
