namespace GarbeNix.DocumentGen.Renderers.Html
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// HTML rendering options.
    /// </summary>
    [Localizable(false)]
    public class HtmlRenderOptions : RenderOptions
    {
        private string path;
        private string styleSheet;

        /// <summary>
        /// Initializes a new instance of the <see cref="HtmlRenderOptions"/> class.
        /// </summary>
        /// <param name="path">Position to render HTML pages.</param>
        public HtmlRenderOptions(string path)
            : this(path, @"style/defaultStyle.css")
        {
            // Only this constructor turns on DefaultStyleSheet, so BeginDocument writes
            // defaultStyle.css only when the default path is in use.
            this.DefaultStyleSheet = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="HtmlRenderOptions"/> class.
        /// </summary>
        /// <param name="path">Position to render HTML pages.</param>
        /// <param name="styleSheet">Name of style sheet to use.</param>
        public HtmlRenderOptions(string path, string styleSheet)
        {
            if (path == null)
            {
                throw new ArgumentNullException("path");
            }

            // Page headers and a collapsible TOC are on by default; a caller can turn them off
            // through the setters.
            this.EmitPageHeaders = true;
            this.UseCollapsibleToc = true;

            // Path is stored with a trailing backslash, because the renderer builds file paths by
            // joining strings directly, as in Path + "style".
            if (path.EndsWith(@"\", StringComparison.Ordinal))
            {
                this.Path = path;
            }
            else
            {
                this.Path = path + @"\";
            }

            // The style sheet is not checked; it is joined after RootLink into the page header's
            // link tag as given.
            this.StyleSheet = styleSheet;
        }

        /// <summary>
        /// Gets or sets a value indicating whether to clean the output folder.
        /// </summary>
        public bool CleanOutputFolder { get; set; }

        /// <summary>
        /// Gets a value indicating whether to use default style sheet.
        /// </summary>
        public bool DefaultStyleSheet { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether to emit page headers.
        /// </summary>
        public bool EmitPageHeaders { get; set; }

        /// <summary>
        /// Gets the path.
        /// </summary>
        public string Path
        {
            get { return this.path; }
            private set { this.path = value; }
        }

        /// <summary>
        /// Gets the style sheet.
        /// </summary>
        public string StyleSheet
        {
            get { return this.styleSheet; }
            private set { this.styleSheet = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to use collapsable nodes in the HTML TOC
        /// </summary>
        public bool UseCollapsibleToc { get; set; }
    }
}
