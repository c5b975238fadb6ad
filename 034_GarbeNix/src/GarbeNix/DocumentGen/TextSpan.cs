using GarbeNix.DocumentGen.Enumerations;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a span of text that has a given style.
    /// </summary>
    public class TextSpan
    {
        private readonly HighlightingStyle _style;
        private readonly string _text;

        /// <summary>
        /// Initializes a new instance of the <see cref="TextSpan"/> class.
        /// </summary>
        /// <param name="style">
        /// The style.
        /// </param>
        /// <param name="text">
        /// The text.
        /// </param>
        public TextSpan(HighlightingStyle style, string text)
        {
            _style = style;
            _text = text;
        }

        /// <summary>
        /// Gets the style.
        /// </summary>
        public HighlightingStyle Style
        {
            get { return _style; }
        }

        /// <summary>
        /// Gets the text.
        /// </summary>
        public string Text
        {
            get { return _text; }
        }
    }
}
