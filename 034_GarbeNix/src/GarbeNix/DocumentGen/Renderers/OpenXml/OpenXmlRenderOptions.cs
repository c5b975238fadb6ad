#region

using System;
using System.ComponentModel;
using System.Drawing;
using GarbeNix.DocumentGen.Enumerations;

#endregion

namespace GarbeNix.DocumentGen.Renderers.OpenXml
{
    /// <summary>
    ///     The options for the Open XML renderer.
    /// </summary>
    [Localizable(false)]
    public class OpenXmlRenderOptions : RenderOptions
    {
        private string _fileName;

        /// <summary>
        ///     Creates an instance with default settings.
        /// </summary>
        public OpenXmlRenderOptions(string fileName)
        {
            // These defaults give each token kind a fixed colour; callers can override any of them
            // after construction through the public setters.
            NumberColor = ColorTranslator.FromHtml("#800000");
            StringColor = ColorTranslator.FromHtml("#FF0000");
            IdentifierColor = ColorTranslator.FromHtml("#000000");
            CommentColor = ColorTranslator.FromHtml("#008080");
            OperatorColor = ColorTranslator.FromHtml("#808080");
            FunctionColor = ColorTranslator.FromHtml("#FF00FF");
            LinkColor = ColorTranslator.FromHtml("#0000A0");
            KeywordColor = ColorTranslator.FromHtml("#0000FF");
            // The file name can only be set here, so it is fixed for the life of the options
            // object.
            FileName = fileName;
        }

        /// <summary>
        ///     The color that is used for comments.
        /// </summary>
        public Color CommentColor { get; set; }

        public String FileName { get { return _fileName;}
            private set { _fileName = value; } }

        /// <summary>
        ///     The color that is used for function calls.
        /// </summary>
        /// <remarks>Only used in the Visual Basic highlighter.</remarks>
        public Color FunctionColor { get; set; }

        /// <summary>
        ///     The color that is used for identifiers.
        /// </summary>
        public Color IdentifierColor { get; set; }

        /// <summary>
        ///     The color that is used for keywords.
        /// </summary>
        public Color KeywordColor { get; set; }

        /// <summary>
        ///     The color that is used for links.
        /// </summary>
        public Color LinkColor { get; set; }

        /// <summary>
        ///     The color that is used for number literals.
        /// </summary>
        public Color NumberColor { get; set; }

        /// <summary>
        ///     The color that is used for operators.
        /// </summary>
        /// <remarks>Only used in the Visual Basic highlighter.</remarks>
        public Color OperatorColor { get; set; }

        /// <summary>
        ///     The color that is used for string literals.
        /// </summary>
        public Color StringColor { get; set; }

        /// <summary>
        /// Gets the span color.
        /// </summary>
        /// <param name="style">The style.</param>
        /// <returns></returns>
        public Color? GetSpanColor(HighlightingStyle style)
        {
            // Only these seven styles map to a colour; LinkColor is never returned here.
            switch (style)
            {
                case HighlightingStyle.Keyword:
                    return KeywordColor;
                case HighlightingStyle.Function:
                    return FunctionColor;
                case HighlightingStyle.Operator:
                    return OperatorColor;
                case HighlightingStyle.Comment:
                    return CommentColor;
                case HighlightingStyle.Identifier:
                    return IdentifierColor;
                case HighlightingStyle.String:
                    return StringColor;
                case HighlightingStyle.Number:
                    return NumberColor;
                default:
                    // Any other style returns null, which CreateColoredRun treats as "no colour",
                    // leaving the text in the inherited colour.
                    return null;
            }
        }
    }
}
