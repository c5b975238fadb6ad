namespace App.Support
{
    using System.Drawing;
    using System.Globalization;
    
    /// <summary>
    /// <c>Color</c> extension methods.
    /// </summary>
    internal static class ColorExtensions
    {
        /// <summary>
        /// Converts a color to an RTF color string.
        /// </summary>
        /// <param name="this">The color.</param>
        /// <returns>RTF color.</returns>
        public static string ToRtfColorString(this Color @this)
        {
            // The invariant culture keeps the digits unlocalized; RGB(0, 0, 160) becomes
            // "\red0\green0\blue160", one color table entry without the trailing semicolon.
            return string.Format(
                CultureInfo.InvariantCulture, @"\red{0}\green{1}\blue{2}", @this.R, @this.G, @this.B);
        }
    }
}
