using System;
using System.IO;

using App.Support;

namespace GarbeNix.DocumentGen.Renderers.Html {
    /// <summary>
    ///     Represents a renderer that can generate a stack of linked HTML frames containing a table of contents and documentation content. 
    /// </summary>
    public class HtmlFramesetRenderer : HtmlRenderer {
        #region Constructor Methods
        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlFramesetRenderer" /> class with a given set of rendering options.  
        /// </summary>
        /// <param name="options">
        ///     An <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlRenderOptions" /> object that specifies how the renderer should render documentation output.
        /// </param>
        public HtmlFramesetRenderer(HtmlRenderOptions options)
            : base(options) {}
        #endregion

        #region Properties
        /// <summary>
        ///     Gets a string containing a descriptive name for the renderer.  This string is used to present the renderer type name to, for example, the user interface.  
        /// </summary>
        public override string RendererTypeName {
            get { return ImageResources.HtmlFramesetRenderer_HTML_Frameset; }
        }

        /// <summary>
        ///     Gets a Boolean value that indicates whether or not the renderer should render the <see cref="GarbeNix.DocumentGen.TocLinkPlaceholderDocumentElement" /> as a link back to the table of contents.  This renderer does not.  
        /// </summary>
        protected override bool ShouldRenderTocLink {
            get { return false; }
        }
        #endregion

        #region Initiation Methods
        /// <summary>
        ///     Begins the document rendering.  This method is called immediately before rendering begins.
        /// </summary>
        public override void BeginDocument() {
            base.BeginDocument();

            // The frameset page is written before any content page exists; it names "_toc.html"
            // and "default.html", which must match the names from GetTocFilePath and the "default"
            // mapping in HtmlFramesetRenderState.
            using (TextWriter framesetWriter = new StreamWriter(GetFramesetFilePath(RenderOptions))) {
                framesetWriter.WriteLine("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
                framesetWriter.WriteLine("<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Frameset//EN\" \"http://www.w3.org/TR/xhtml1/DTD/xhtml1-frameset.dtd\">");
                framesetWriter.WriteLine("<html xmlns=\"http://www.w3.org/1999/xhtml\" lang=\"en\" xml:lang=\"en\">");
                framesetWriter.WriteLine("<head>");
                framesetWriter.WriteLine("<link rel=\"STYLESHEET\" type=\"text/css\" href=\"" + RenderOptions.StyleSheet + "\" />");
                framesetWriter.WriteLine("<title>" + Sanitize(RenderState.Document.Title) + "</title>");
                framesetWriter.WriteLine("</head>");
                // The navigation column is fixed at 250 pixels and the content frame takes the
                // rest. The frame names matter: "main" is the target that the table of contents'
                // base element points at.
                framesetWriter.WriteLine("<frameset cols=\"250,*\">");
                framesetWriter.WriteLine("    <frame name=\"left_nav\" src=\"_toc.html\" frameborder=\"0\" />");
                framesetWriter.WriteLine("    <frame name=\"main\" src=\"default.html\" frameborder=\"1\" />");
                framesetWriter.WriteLine("    <noframes>");
                framesetWriter.WriteLine("        <body>");
                framesetWriter.WriteLine("            <p>");
                framesetWriter.WriteLine("                This page uses frames, but your browser does not support them.");
                framesetWriter.WriteLine("                <br/>");
                framesetWriter.WriteLine("                <br/>");
                framesetWriter.WriteLine("                Frames: ");
                framesetWriter.WriteLine("                <a href=\"_toc.html\">Navigation</a>, <a href=\"default.html\">Content</a>");
                framesetWriter.WriteLine("            </p>");
                framesetWriter.WriteLine("        </body>");
                framesetWriter.WriteLine("    </noframes>");
                framesetWriter.WriteLine("</frameset>");
                framesetWriter.WriteLine("</html>");
            }

            // The table of contents is built here, before any topic is rendered, by pre-rendering
            // its own TableOfContents against the current render state. So BeginDocument must run
            // after the render state exists, which base.BeginDocument handles.
            using (TextWriter tocWriter = new StreamWriter(GetTocFilePath(RenderOptions))) {
                tocWriter.WriteLine("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
                tocWriter.WriteLine("<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Transitional//EN\" \"http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd\">");
                tocWriter.WriteLine("<html xmlns=\"http://www.w3.org/1999/xhtml\" lang=\"en\" xml:lang=\"en\">");
                tocWriter.WriteLine("<head>");
                // Every link in this page opens in the frame named "main", so no anchor needs its
                // own target attribute.
                tocWriter.WriteLine("<base target=\"main\" />");
                if (RenderOptions.UseCollapsibleToc) {
                    tocWriter.WriteLine("<script type=\"text/javaScript\" src=\"script/mktree.js\"></script>");
                }
                tocWriter.WriteLine("<link rel=\"STYLESHEET\" type=\"text/css\" href=\"" + RenderOptions.StyleSheet + "\" />");
                tocWriter.WriteLine("<title>Table Of Contents</title>");
                tocWriter.WriteLine("</head>");
                tocWriter.WriteLine("<body>");
                tocWriter.WriteLine("<div class=\"content\">");
                tocWriter.WriteLine("<div class=\"topicHeading\">");
                tocWriter.WriteLine("<h2>Table Of Contents</h2>");
                tocWriter.WriteLine("</div>");
                // The collapsible tree relies on mktree.js finding the "mktree" class on the outer
                // list. Without the script the plain list is emitted.
                tocWriter.WriteLine(RenderOptions.UseCollapsibleToc ? "<ul class=\"mktree\">" : "<ul>");
                TableOfContents toc = new TableOfContents("Table Of Contents");
                toc.PreRender(this, RenderState);
                // The outer list counts as depth 1. Each topic's IndexDepth is compared with the
                // previous topic's depth to decide how many list and item tags to close or open.
                Int32 currentDepth = 1;
                Boolean first = true;
                foreach (Topic currentTopic in toc.TopicList) {
                    Int32 depth = currentTopic.IndexDepth;
                    // Going back up closes the open item, then one nested list and its parent item
                    // per level left. For example, going from depth 3 to depth 1 closes the item,
                    // then the list and item indented 4 spaces, then the list and item indented 2
                    // spaces.
                    if (depth < currentDepth) {
                        tocWriter.WriteLine("</li>");
                        tocWriter.WriteLine(new String(' ', (currentDepth - 1) * 2) + "</ul>");
                        tocWriter.WriteLine(new String(' ', (currentDepth - 1) * 2) + "</li>");
                        for (Int32 i = currentDepth - 1; i > depth; i--) {
                            tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</ul>");
                            tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</li>");
                        }
                    }
                    else if (depth == currentDepth && !first) {
                        tocWriter.WriteLine("</li>");
                    }
                    else if (depth > currentDepth) {
                        tocWriter.WriteLine();
                        tocWriter.WriteLine(new String(' ', (depth - 1) * 2) + "<ul>");
                    }

                    first = false;

                    // Indentation is two spaces per level, so a depth-2 item starts with 4 spaces.
                    // The indentation is cosmetic and has no effect on structure.
                    tocWriter.Write(new String(' ', depth * 2) + "<li>");

                    // Spaces in file names are escaped as %20 so the href stays one valid URL
                    // token.
                    String linkFileName = RenderState.GetHtmlLinkFileName(currentTopic.PageObject).Replace(" ", "%20");
                    String linkLabel = RenderOptions.EmitOutliningNumbers
                                           ? currentTopic.IndexString + " " + Sanitize(currentTopic.Title)
                                           : Sanitize(currentTopic.Title);

                    // The anchor name is "topic" plus the outline index with dots turned into
                    // underscores. For example, index "2.3.1" links to "#topic2_3_1", which must
                    // match the anchor written on the content page.
                    tocWriter.Write("<a href=\"" + linkFileName + "#topic" + currentTopic.IndexString.Replace(".", "_") + "\">");
                    WriteTopicImage(currentTopic, tocWriter, false);
                    tocWriter.Write(linkLabel + "</a>");

                    currentDepth = depth;
                }
                // After the loop, every level still open is closed in the same way as a step back
                // up to depth 1. This assumes at least one topic was written; with an empty list
                // these closing tags have no matching openers.
                tocWriter.WriteLine("</li>");
                if (currentDepth > 1) {
                    tocWriter.WriteLine(new String(' ', (currentDepth - 1) * 2) + "</ul>");
                    tocWriter.WriteLine(new String(' ', (currentDepth - 1) * 2) + "</li>");
                }
                for (Int32 i = currentDepth - 1; i > 1; i--) {
                    tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</ul>");
                    tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</li>");
                }
                // This closes the outermost list opened before the loop.
                tocWriter.WriteLine("</ul>");
                tocWriter.WriteLine("</div>");
                tocWriter.WriteLine("</body>");
                tocWriter.WriteLine("</html>");
            }
        }
        #endregion

        #region Termination Methods
        /// <summary>
        ///     Performs post-rendering operations.  This renderer has none.  This method is called immediately after processing of the <see cref="GarbeNix.DocumentGen.DocumentElement" /> objects is complete.
        /// </summary>
        /// <param name="tableOfContentsObject">
        ///     The generated <see cref="GarbeNix.DocumentGen.TableOfContents" /> object containing the <see cref="GarbeNix.DocumentGen.Topic" />s included in the documentation.
        /// </param>
        public override void PostRender(TableOfContents tableOfContentsObject) {}
        #endregion

        #region Initiation Methods
        /// <summary>
        ///     Performs tasks that need to be performed prior to rendering.  This renderer has none.
        /// </summary>
        /// <param name="tableOfContentsObject">
        ///     A <see cref="GarbeNix.DocumentGen.TableOfContents" /> object containing the <see cref="GarbeNix.DocumentGen.Topic" />s that will be included in the documentation.
        /// </param>
        public override void PreRender(TableOfContents tableOfContentsObject) {}
        #endregion

        #region Implementation Methods
        /// <summary>
        ///     Creates a new <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlFramesetRenderState" /> object for the renderer based on a given <see cref="GarbeNix.DocumentGen.Document" />.
        /// </summary>
        /// <param name="document">
        ///     A <see cref="GarbeNix.DocumentGen.Document" /> object instance containing the document that the renderer will generate output from.
        /// </param>
        /// <returns>
        ///     An <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlRenderState" />-derived class instance representing the renderer's view of the current render state of the given document.
        /// </returns>
        protected override HtmlRenderState CreateNewRenderState(Document document) {
            // The frameset state keeps readable, title-based file names, unlike the numbered names
            // used for compiled help.
            return new HtmlFramesetRenderState(document);
        }

        #region static members
        /// <summary>
        /// options.Path is concatenated directly, so it must already end with a directory
        /// separator.
        /// </summary>
        private static String GetFramesetFilePath(HtmlRenderOptions options) {
            return options.Path + "index.html";
        }

        private static String GetTocFilePath(HtmlRenderOptions options) {
            return options.Path + "_toc.html";
        }
        #endregion
        #endregion
    }
}
