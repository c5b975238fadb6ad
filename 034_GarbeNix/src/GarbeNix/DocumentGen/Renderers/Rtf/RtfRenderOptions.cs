namespace GarbeNix.DocumentGen.Renderers.Rtf
{
    using System.Drawing;

    /// <summary>
    /// Represents a set of RTF render options.
    /// </summary>
    [System.ComponentModel.Localizable(false)]
    public class RtfRenderOptions : RenderOptions
    {
        /// <summary>
        /// The filename.
        /// </summary>
        private string _fileName;

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfRenderOptions"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public RtfRenderOptions(string fileName)
        {
            // Initialize all colors to their appropriate default values
            this.NumberColor = ColorTranslator.FromHtml("#800000");
            // Every color gets a default, so a renderer can use the options without setting any of
            // them.
            this.StringColor = ColorTranslator.FromHtml("#FF0000");
            this.IdentifierColor = ColorTranslator.FromHtml("#000000");
            this.CommentColor = ColorTranslator.FromHtml("#008080");
            this.OperatorColor = ColorTranslator.FromHtml("#808080");
            this.FunctionColor = ColorTranslator.FromHtml("#FF00FF");
            this.LinkColor = ColorTranslator.FromHtml("#0000A0");
            this.KeywordColor = ColorTranslator.FromHtml("#0000FF");
            this.TableBodyBackgroundColor = ColorTranslator.FromHtml("#F2F2F2");
            this.TableHeaderBackgroundColor = ColorTranslator.FromHtml("#E8E8E8");
            this.DocumentTextColor = ColorTranslator.FromHtml("#000060");

            // The file name is stored unchecked; a null or empty name only fails once
            // OpenDocumentWriter tries to create the file.
            this.FileName = fileName;
        }

        /// <summary>
        /// Gets or sets the color to use when rendering a comment while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with comments in code regions.</value>
        public Color CommentColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering plain text as graphical content.
        /// </summary>
        /// <value>The color for plain, non-code document text.</value>
        public Color DocumentTextColor { get; set; }

        /// <summary>
        /// Gets the filename for the renderer to create.
        /// </summary>
        /// <value>The filename.</value>
        public string FileName
        {
            get
            {
                return this._fileName;
            }

            // Private setter: the target file is fixed at construction, one options instance per
            // output file.
            private set
            {
                this._fileName = value;
            }
        }

        /// <summary>
        /// Gets or sets the color to use when rendering functions while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with functions in code regions.</value>
        public Color FunctionColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering identifiers while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with identifiers in code regions.</value>
        public Color IdentifierColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering keywords while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with keywords in code regions.</value>
        public Color KeywordColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering hypertext links using their hyperlink styling for the <see cref="TopicLink"/> class.
        /// </summary>
        /// <value>The color for displaying document hyperlinks.</value>
        public Color LinkColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering numbers while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with numbers in code regions.</value>
        public Color NumberColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering operators while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with operators in code regions.</value>
        public Color OperatorColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering strings while graphically highlighting code.
        /// </summary>
        /// <value>The color associated with strings in code regions.</value>
        public Color StringColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering table body cell backgrounds.
        /// </summary>
        /// <value>The color of the table body background.</value>
        public Color TableBodyBackgroundColor { get; set; }

        /// <summary>
        /// Gets or sets the color to use when rendering table header cell backgrounds.
        /// </summary>
        /// <value>The color of the table header background.</value>
        public Color TableHeaderBackgroundColor { get; set; }
    }
}
