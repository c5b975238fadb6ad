using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

using App.Support;

using GarbeNix.Common.Helper;

namespace GarbeNix.DocumentGen.Renderers.Html {
    /// <summary>
    ///     Represents a renderer that can generate a compiled help file containing a table of contents and documentation content. 
    /// </summary>
    public class ChmRenderer : HtmlRenderer {
        private readonly ChmRenderOptions renderOptions;
        /// <summary>
        /// This set collects every page file linked from the table of contents so the project file
        /// can list each one once. Comparison ignores case, matching the file system's treatment of
        /// names, so "Page.html" and "page.html" count as one entry.
        /// </summary>
        private readonly HashSet<String> fileNames = new HashSet<String>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderer" /> class with a given set of rendering options.  
        /// </summary>
        /// <param name="options">
        ///     A <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderOptions" /> object that specifies how the renderer should render documentation output.
        /// </param>
        public ChmRenderer(ChmRenderOptions options)
            : base(GetHtmlRenderOptions(options)) {
            renderOptions = options;
        }
        
        #region Properties
        /// <summary>
        ///     Gets a Boolean indicating whether the renderer has a finalization stage during which additional processing occurs.  This renderer compiles the help file after the main rendering operations, so the value is always <strong>true</strong>.  
        /// </summary>
        public override Boolean HasFinalizationStage {
            get { return true; }
        }

        /// <summary>
        ///     Gets a string containing a descriptive name for the renderer.  This string is used to present the renderer type name to, for example, the user interface.  
        /// </summary>
        public override String RendererTypeName {
            get { return ImageResources.ChmRenderer_CHM; }
        }
        #endregion

        #region Properties
        /// <summary>
        ///     Gets a Boolean value that indicates whether or not the renderer should render the <see cref="GarbeNix.DocumentGen.TocLinkPlaceholderDocumentElement" /> as a link back to the table of contents.  This renderer does not.  
        /// </summary>
        protected override Boolean ShouldRenderTocLink {
            get { return false; }
        }

        private String IndexFile {
            get { return renderOptions.TemporaryPath + "\\index.hhk"; }
        }

        private String ProjectFile {
            get { return renderOptions.TemporaryPath + "\\project.hhp"; }
        }

        private String TocFile {
            get { return renderOptions.TemporaryPath + "\\toc.hhc"; }
        }
        #endregion


        #region Initiation Methods
        /// <summary>
        ///     Begins the document rendering.  This method is called immediately before rendering begins.
        /// </summary>
        public override void BeginDocument() {
            base.BeginDocument();
            // The set is cleared so a second render with the same renderer does not carry over
            // file names from the previous run.
            fileNames.Clear();

            // The contents and index files are written in code page 1252 rather than UTF-8,
            // because the help compiler reads them as single-byte text.
            using (TextWriter tocWriter = new StreamWriter(TocFile, false, Encoding.GetEncoding(1252))) {
                using (TextWriter indexWriter = new StreamWriter(IndexFile, false, Encoding.GetEncoding(1252))) {
                    tocWriter.WriteLine("<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">");
                    tocWriter.WriteLine("<HTML><BODY>");
                    tocWriter.WriteLine(String.Empty);

                    indexWriter.WriteLine("<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">");
                    indexWriter.WriteLine("<HTML><BODY>");
                    indexWriter.WriteLine(String.Empty);

                    tocWriter.WriteLine("<UL>");
                    indexWriter.WriteLine("<UL>");

                    // As with the frameset output, the table of contents is pre-rendered here
                    // against the live render state, so the file names match the pages written
                    // later.
                    var toc = new TableOfContents("Table Of Contents");
                    toc.PreRender(this, RenderState);

                    var currentDepth = 1;
                    foreach (Topic currentTopic in toc.TopicList) {
                        var depth = currentTopic.IndexDepth;
                        // The contents file uses nested lists without item close tags, so stepping
                        // up only closes lists, one per level. For example, going from depth 3 to
                        // depth 1 closes the lists indented 4 and 2 spaces.
                        if (depth < currentDepth) {
                            for (var i = currentDepth; i > depth; i--) {
                                tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</UL>");
                            }
                        }
                        else if (depth > currentDepth) {
                            tocWriter.WriteLine();
                            tocWriter.WriteLine(new String(' ', (depth - 1) * 2) + "<UL>");
                        }

                        tocWriter.WriteLine(new String(' ', depth * 2) + "<LI><OBJECT type=\"text/sitemap\">");
                        // The index is a flat list; each topic is added at the same list level,
                        // and only its indentation follows its depth.
                        indexWriter.WriteLine(new String(' ', depth * 2) + "<LI><OBJECT type=\"text/sitemap\">");

                        // Double quotes in the title are escaped so they cannot end the value
                        // attribute early.
                        String nameParam = "<param name=\"Name\" value=\"" + Sanitize(currentTopic.Title).Replace("\"", "&quot;") + "\">";
                        String linkFileName = RenderState.GetHtmlLinkFileName(currentTopic.PageObject).Replace(" ", "%20");
                        // Only pages reached through the table of contents are recorded, and the
                        // project file lists only those pages.
                        fileNames.Add(linkFileName);
                        String localParam = "<param name=\"Local\" value=\"" + linkFileName + "#topic" + currentTopic.IndexString.Replace(".", "_") + "\">";

                        tocWriter.WriteLine(nameParam);
                        tocWriter.WriteLine(localParam);

                        indexWriter.WriteLine(nameParam);
                        indexWriter.WriteLine(localParam);

                        // A topic counts as a folder only if it has children and those children
                        // are included in the contents. Image number 1 is used for a folder and 11
                        // for a leaf page.
                        var isFolder = (currentTopic.TopicList != null) && (currentTopic.TopicList.Count > 0) && currentTopic.IncludeChildrenInToc;
                        tocWriter.WriteLine("<param name=\"ImageNumber\" value=\"" + (isFolder ? "1" : "11") + "\">");
                        tocWriter.WriteLine("</OBJECT>");
                        indexWriter.WriteLine("</OBJECT>");

                        currentDepth = depth;
                    }

                    // Nested lists still open are closed down to depth 1; the outermost list is
                    // closed after the index is finished.
                    for (var i = currentDepth; i > 1; i--) {
                        tocWriter.WriteLine(new String(' ', (i - 1) * 2) + "</UL>");
                    }
                    indexWriter.WriteLine("</UL>");
                    indexWriter.WriteLine("</body>");
                    indexWriter.WriteLine("</html>");

                    tocWriter.WriteLine("</UL>");
                    tocWriter.WriteLine("</body>");
                    tocWriter.WriteLine("</html>");
                }
            }
        }
        #endregion

        #region Termination Methods
        /// <summary>
        ///     Finishes the rendering operation: writes the help project file, runs the HTML Help Compiler and deletes the temporary directory.
        /// </summary>
        public override void EndDocument() {
            base.EndDocument();

            // The project file is written at EndDocument, after all pages exist, because it lists
            // the rendered files and the images found on disk.
            using (TextWriter projectFileWriter = new StreamWriter(ProjectFile)) {
                projectFileWriter.WriteLine("[OPTIONS]");
                projectFileWriter.WriteLine("Compatibility=1.1 or later");
                projectFileWriter.WriteLine("Compiled file=" + renderOptions.OutputFileName);
                projectFileWriter.WriteLine("Flat=No");
                projectFileWriter.WriteLine("Default topic=default.html");
                // The contents and index files are referenced by full path and quoted, because
                // TemporaryPath can contain spaces.
                projectFileWriter.WriteLine("Contents file=\"" + TocFile + "\"");
                projectFileWriter.WriteLine("Index file=\"" + IndexFile + "\"");
                projectFileWriter.WriteLine("Display compile progress=No");
                projectFileWriter.WriteLine("Full-text search=Yes");
                projectFileWriter.WriteLine("Language=0x409 English (United States)");
                projectFileWriter.WriteLine("Title=" + RenderState.Document.Title);
                projectFileWriter.WriteLine();
                projectFileWriter.WriteLine("[FILES]");
                projectFileWriter.WriteLine();
                // The help compiler expects backslashes, so URL-style separators in file names are
                // converted.
                fileNames.Each(x => projectFileWriter.WriteLine(x.Replace("/", "\\")));
                projectFileWriter.WriteLine(renderOptions.StyleSheet.Replace("/", "\\"));
                
                // include images as well.
                var path = renderOptions.TemporaryPath + "\\images";
                if (Directory.Exists(path)) {
                    // Every file under the images folder, including subfolders, is added as a path
                    // relative to TemporaryPath. For example, with TemporaryPath "C:\T\tmp1", the
                    // file "C:\T\tmp1\images\a.png" becomes "images\a.png"; the +1 skips the
                    // separator.
                    foreach (var file in Directory.GetFiles(path, "*.*", SearchOption.AllDirectories)) {
                        projectFileWriter.WriteLine(file.Substring(renderOptions.TemporaryPath.Length + 1));
                    }
                }
            }

            // The compiler writes the output file itself, so its directory has to exist before the
            // process starts.
            renderOptions.OutputFileName.EnsureDirectoryExistsForFile();
            using (var process = new Process()) {
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.FileName = renderOptions.HelpCompilerFileName;
                // The working directory is set to the staging folder so the relative page and
                // image paths in the project file resolve there.
                process.StartInfo.WorkingDirectory = renderOptions.TemporaryPath;
                process.StartInfo.Arguments = "\"" + ProjectFile + "\"";
                process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                process.StartInfo.CreateNoWindow = true;
                process.Start();
                // The call blocks until the compiler exits, so the temporary files are not deleted
                // while it is still reading them.
                process.WaitForExit();
                CompletedSuccessfully = (process.ExitCode != 0);
            }

            // The staging folder and all its files are removed. IO and access errors are caught
            // and ignored, so a file still held open does not turn a finished compile into an
            // exception.
            try {
                Directory.Delete(renderOptions.TemporaryPath, true);
            }
            catch (IOException) {}
            catch (UnauthorizedAccessException) {}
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
        ///     Creates a new <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderState" /> object for the renderer based on a given <see cref="GarbeNix.DocumentGen.Document" />.
        /// </summary>
        /// <param name="document">
        ///     A <see cref="GarbeNix.DocumentGen.Document" /> object instance containing the document that the renderer will generate output from.
        /// </param>
        /// <returns>
        ///     An <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlRenderState" />-derived class instance representing the renderer's view of the current render state of the given document.
        /// </returns>
        protected override HtmlRenderState CreateNewRenderState(Document document) {
            return new ChmRenderState(document);
        }

        /// <summary>
        ///     Writes the HTML header to the document page, including the page title and the style sheet reference. 
        /// </summary>
        /// <param name="documentPageObject">
        ///     A <see cref="GarbeNix.DocumentGen.DocumentPage" /> object to be rendered.
        /// </param>
        protected override void WritePageHeader(DocumentPage documentPageObject) {
            if (documentPageObject == null) {
                throw new ArgumentNullException("documentPageObject");
            }

            // Pages declare UTF-8 here, while the contents and index files use code page 1252.
            RenderState.CurrentPageWriter.WriteLine("<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">");
            RenderState.CurrentPageWriter.WriteLine("<html>");
            RenderState.CurrentPageWriter.WriteLine("<head>");
            RenderState.CurrentPageWriter.WriteLine("<meta http-equiv=\"Content-Type\"");
            RenderState.CurrentPageWriter.WriteLine("content=\"text/html; charset=UTF-8\">");

            RenderState.CurrentPageWriter.WriteLine("<title>" + Sanitize(RenderState.Document.Title + " : " + documentPageObject.Title) + "</title>");

            // The style sheet is referenced twice: once through an @import rule and once through a
            // link marked disabled.
            RenderState.CurrentPageWriter.WriteLine("<style>@import url(" + renderOptions.StyleSheet + ");</style>");
            RenderState.CurrentPageWriter.WriteLine("<link disabled rel=\"stylesheet\" href=\"" + renderOptions.StyleSheet + "\">");

            RenderState.CurrentPageWriter.WriteLine("</head>"); //close tag
        }
        #endregion

        #region static methods
        /// <summary>
        /// This helper exists because the base constructor call needs the HTML options before the
        /// constructor body runs; a null argument is reported under the constructor's parameter
        /// name.
        /// </summary>
        private static HtmlRenderOptions GetHtmlRenderOptions(ChmRenderOptions options) {
            if (options == null) {
                throw new ArgumentNullException("options");
            }

            return options.HtmlRenderOptions;
        }
        #endregion
    }
}
