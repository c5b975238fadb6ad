namespace GarbeNix.UI.Wizard
{
    using System.Drawing;

    /// <summary>
    /// Describes the colour scheme of the chunks.
    /// </summary>
    public abstract class ChunkTabsColorScheme
    {
        /// <summary>
        /// Gets the background.
        /// </summary>
        /// <value>The background.</value>
        public abstract Color Background { get; }

        /// <summary>
        /// Gets the color of the button disabled gradient begin.
        /// </summary>
        /// <value>The color of the button disabled gradient begin.</value>
        public abstract Color ButtonDisabledGradientBegin { get; }

        /// <summary>
        /// Gets the color of the button disabled gradient end.
        /// </summary>
        /// <value>The color of the button disabled gradient end.</value>
        public abstract Color ButtonDisabledGradientEnd { get; }

        /// <summary>
        /// Gets the color of the button disabled gradient middle.
        /// </summary>
        /// <value>The color of the button disabled gradient middle.</value>
        public abstract Color ButtonDisabledGradientMiddle { get; }

        /// <summary>
        /// Gets the color of the button gradient begin.
        /// </summary>
        /// <value>The color of the button gradient begin.</value>
        public abstract Color ButtonGradientBegin { get; }

        /// <summary>
        /// Gets the color of the button gradient end.
        /// </summary>
        /// <value>The color of the button gradient end.</value>
        public abstract Color ButtonGradientEnd { get; }

        /// <summary>
        /// Gets the color of the button gradient middle.
        /// </summary>
        /// <value>The color of the button gradient middle.</value>
        public abstract Color ButtonGradientMiddle { get; }

        /// <summary>
        /// Gets the color of the button hover gradient begin.
        /// </summary>
        /// <value>The color of the button hover gradient begin.</value>
        public abstract Color ButtonHoverGradientBegin { get; }

        /// <summary>
        /// Gets the color of the button hover gradient end.
        /// </summary>
        /// <value>The color of the button hover gradient end.</value>
        public abstract Color ButtonHoverGradientEnd { get; }

        /// <summary>
        /// Gets the color of the button hover gradient middle.
        /// </summary>
        /// <value>The color of the button hover gradient middle.</value>
        public abstract Color ButtonHoverGradientMiddle { get; }

        /// <summary>
        /// Gets the color of the button selected gradient begin.
        /// </summary>
        /// <value>The color of the button selected gradient begin.</value>
        public abstract Color ButtonSelectedGradientBegin { get; }

        /// <summary>
        /// Gets the color of the button selected gradient end.
        /// </summary>
        /// <value>The color of the button selected gradient end.</value>
        public abstract Color ButtonSelectedGradientEnd { get; }

        /// <summary>
        /// Gets the color of the button selected gradient middle.
        /// </summary>
        /// <value>The color of the button selected gradient middle.</value>
        public abstract Color ButtonSelectedGradientMiddle { get; }

        /// <summary>
        /// Gets the color of the button selected highlight.
        /// </summary>
        /// <value>The color of the button selected highlight.</value>
        public abstract Color ButtonSelectedHighlight { get; }

        /// <summary>
        /// Gets the button separator.
        /// </summary>
        /// <value>The button separator.</value>
        public abstract Color ButtonSeparator { get; }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <value>The description.</value>
        public abstract Color Description { get; }

        /// <summary>
        /// Gets the color of the disabled text.
        /// </summary>
        /// <value>The color of the disabled text.</value>
        public abstract Color DisabledText { get; }
        
        /// <summary>
        /// Gets the number.
        /// </summary>
        /// <value>The number.</value>
        public abstract Color Number { get; }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title.</value>
        public abstract Color Title { get; }
        
        /// <summary>
        /// Converts the colour to grayscale.
        /// </summary>
        /// <param name="source">The source colour.</param>
        /// <returns>The grayscale copy.</returns>
        /// <remarks>http://www.codeproject.com/KB/GDI-plus/CsTranspTutorial2.aspx</remarks>
        public static Color ToGrayscale(Color source)
        {
            // Weighted luminance sum with green weighted most; the weights add to 1.0, so the
            // result stays within 0 to 255. E.g. pure red (255,0,0) gives 76.5, cast down to 76.
            int amount = (int)((source.R * 0.3) + (source.G * 0.59) + (source.B * 0.11));

            // Alpha is not carried over, so the returned colour is always fully opaque even when
            // the source was transparent.
            return Color.FromArgb(amount, amount, amount);
        }
    }
}
