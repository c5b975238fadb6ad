namespace GarbeNix.DocumentGen.Renderers.Html
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using App.Support;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// HTML renderer.
    /// </summary>
    [Localizable(false)]
    public class HtmlRenderer : Renderer<HtmlRenderOptions, HtmlRenderState>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HtmlRenderer"/> class.
        /// </summary>
        /// <param name="options">Rendering options object.</param>
        public HtmlRenderer(HtmlRenderOptions options)
            : base(options)
        {
        }

        /// <summary>
        /// Gets a value indicating whether renderer has a finalization stage.
        /// </summary>
        public override bool HasFinalizationStage
        {
            // Pages are written in full during rendering, so there is no later pass to run.
            get { return false; }
        }

        /// <summary>
        /// Gets the string representation for the renderer type.
        /// </summary>
        public override string RendererTypeName
        {
            get { return ImageResources.HtmlRenderer_HTML; }
        }

        /// <summary>
        /// Gets a value indicating whether a table of contents link should be included on pages.
        /// </summary>
        protected virtual bool ShouldRenderTocLink
        {
            get { return true; }
        }

        /// <summary>
        /// Does the existing folder type match this rendertype?
        /// </summary>
        /// <param name="folderName">Folder/directory to check type on.</param>
        /// <returns>True if folder is of type html else false.</returns>
        public static bool IsHtmlOutputFolder(string folderName)
        {
            // A missing folder counts as not holding HTML output, so the caller cannot overwrite a
            // folder that is not there as if it were ours.
            if (!Directory.Exists(folderName))
            {
                return false;
            }

            // Every file in the folder must pass, so one foreign file makes the whole folder not
            // HTML output; an empty folder passes.
            foreach (string file in Directory.GetFiles(folderName, "*.*"))
            {
                // Any file without an .html extension rules the folder out straight away.
                if (!file.EndsWith(".html", StringComparison.OrdinalIgnoreCase))
                {
                    return false;
                }

                string fileName;
                try
                {
                    fileName = Path.GetFileName(file);
                }
                catch (ArgumentException)
                {
                    // A path that cannot be split is skipped rather than counted against the
                    // folder.
                    continue;
                }

                // Only the three fixed page names and page files whose name starts with six digits
                // and is longer than six characters are accepted; for example "000012.html" passes
                // and "123456" alone does not. InitializeRender deletes by the same rule, so the
                // two must change together.
                if (fileName != null && !string.Equals(fileName, "default.html", StringComparison.OrdinalIgnoreCase)
                    && !string.Equals(fileName, "index.html", StringComparison.OrdinalIgnoreCase)
                    && !string.Equals(fileName, "_toc.html", StringComparison.OrdinalIgnoreCase)
                    && (fileName.Length <= 6 || !fileName.Take(6).All(char.IsDigit)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Begin document rendering.
        /// </summary>
        public override void BeginDocument()
        {
            // Path always ends in a backslash (see HtmlRenderOptions), so plain concatenation
            // gives a proper subfolder path.
            if (!Directory.Exists(this.RenderOptions.Path + "style"))
            {
                Directory.CreateDirectory(this.RenderOptions.Path + "style");
            }

            if (!Directory.Exists(this.RenderOptions.Path + "script"))
            {
                Directory.CreateDirectory(this.RenderOptions.Path + "script");
            }

            // A custom style sheet is left to the caller; only the default one is written here.
            if (this.RenderOptions.DefaultStyleSheet)
            {
                using (TextWriter styleWriter = new StreamWriter(this.RenderOptions.Path + @"style\defaultStyle.css"))
                {
                    styleWriter.WriteLine(ImageResources.defaultStyle);
                }
            }

            // The tree script is always written because every page header links to
            // script/mktree.js, even when the TOC is not collapsible.
            using (TextWriter scriptWriter = new StreamWriter(this.RenderOptions.Path + @"script\mktree.js"))
            {
                scriptWriter.WriteLine(ImageResources.mktree);
            }

            // The bullet, minus and plus images go next to the style sheet because the default
            // stylesheet refers to them from the style folder.
            ImageResources.bullet.Save(this.RenderOptions.Path + @"style\bullet.gif", ImageFormat.Gif);
            ImageResources.minus.Save(this.RenderOptions.Path + @"style\minus.gif", ImageFormat.Gif);
            ImageResources.plus.Save(this.RenderOptions.Path + @"style\plus.gif", ImageFormat.Gif);
        }

        /// <summary>
        /// End document rendering.
        /// </summary>
        public override void EndDocument()
        {
            this.CompletedSuccessfully = true;
        }

        /// <summary>
        /// Begin a document page.
        /// </summary>
        /// <param name="documentPageObject">Document page to render.</param>
        public override void PostRender(DocumentPage documentPageObject)
        {
            // Closes the content div opened in PreRender for the page, then the body and html, and
            // only after that releases the writer.
            this.RenderState.CurrentPageWriter.WriteLine("</div>");
            this.RenderState.CurrentPageWriter.WriteLine("</body>");
            this.RenderState.CurrentPageWriter.WriteLine("</html>");
            this.RenderState.ClosePageWriter();
        }

        /// <summary>
        /// End a list.
        /// </summary>
        /// <param name="listObject">List to render.</param>
        public override void PostRender(List listObject)
        {
            if (listObject == null)
            {
                throw new ArgumentNullException("listObject");
            }

            // Other list styles write no closing tag, matching PreRender, which writes no opening
            // tag for them.
            switch (listObject.Style)
            {
                case GarbeNix.DocumentGen.Enumerations.ListStyle.Unordered:
                    this.RenderState.CurrentPageWriter.WriteLine("</ul>");
                    break;

                case GarbeNix.DocumentGen.Enumerations.ListStyle.Ordered:
                    this.RenderState.CurrentPageWriter.WriteLine("</ol>");
                    break;
            }
        }

        /// <summary>
        /// End a list item.
        /// </summary>
        /// <param name="listItemObject">List item to render.</param>
        public override void PostRender(ListItem listItemObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("</li>");
        }

        /// <summary>
        /// End a paragraph.
        /// </summary>
        /// <param name="paragraphObject">Paragraph to render.</param>
        public override void PostRender(Paragraph paragraphObject)
        {
            if (paragraphObject == null)
            {
                throw new ArgumentNullException("paragraphObject");
            }

            // Tags close in reverse order of PreRender: strong first, then p, so the nesting stays
            // valid.
            if (paragraphObject.IsBold)
            {
                this.RenderState.CurrentPageWriter.Write("</strong>");
            }

            // Bare segments get no paragraph wrapper, so their text runs inline with the
            // surrounding content.
            if (!paragraphObject.IsBareSegment)
            {
                this.RenderState.CurrentPageWriter.WriteLine("</p>");
            }
        }

        /// <summary>
        /// End a table.
        /// </summary>
        /// <param name="tableObject">Table to render.</param>
        public override void PostRender(Table tableObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("</table>");
        }

        /// <summary>
        /// End a table row.
        /// </summary>
        /// <param name="tableRowObject">Table row to render.</param>
        public override void PostRender(TableRow tableRowObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("</tr>");
        }

        /// <summary>
        /// End a table header cell.
        /// </summary>
        /// <param name="tableHeaderCellObject">Header cell to render.</param>
        public override void PostRender(TableHeaderCell tableHeaderCellObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("</th>");
        }

        /// <summary>
        /// End a table data cell.
        /// </summary>
        /// <param name="tableDataCellObject">Data cell to render.</param>
        public override void PostRender(TableDataCell tableDataCellObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("</td>");
        }

        /// <summary>
        /// End a table of contents.
        /// </summary>
        /// <param name="tableOfContentsObject">Table of contents to render.</param>
        public override void PostRender(TableOfContents tableOfContentsObject)
        {
            // Close the list opened in the Pre-Render function.
            this.RenderState.CurrentPageWriter.WriteLine("</ul>");
        }

        /// <summary>
        /// End a header.
        /// </summary>
        /// <param name="header">Header to render.</param>
        public override void PostRender(Header header)
        {
        }

        /// <summary>
        /// End a topic.
        /// </summary>
        /// <param name="topicObject">Topic to render.</param>
        public override void PostRender(Topic topicObject)
        {
            // Closes the topicContent div opened at the end of PreRender for the topic.
            this.RenderState.CurrentPageWriter.WriteLine("</div>");
        }

        /// <summary>
        /// End a topic link.
        /// </summary>
        /// <param name="topicLinkObject">Topic link to render.</param>
        public override void PostRender(TopicLink topicLinkObject)
        {
        }

        /// <summary>
        /// End an Image.
        /// </summary>
        /// <param name="imageObject">Image to render.</param>
        public override void PostRender(DocumentImage imageObject)
        {
        }

        /// <summary>
        /// Post Render a place holder object.
        /// </summary>
        /// <param name="placeholder">Place holder object.</param>
        public override void PostRender(Placeholder placeholder)
        {
            // Closes the div with the placeholder id and class opened in PreRender.
            this.RenderState.CurrentPageWriter.WriteLine("</div>");
        }

        /// <summary>
        /// End a code segment.
        /// </summary>
        /// <param name="codeSegmentObject">Code segment to render.</param>
        public override void PostRender(CodeSegment codeSegmentObject)
        {
            this.RenderState.CurrentPageWriter.Write("</code></pre><br/>");
        }

        /// <summary>
        /// Begin a document page.
        /// </summary>
        /// <param name="documentPageObject">Document page to render.</param>
        public override void PreRender(DocumentPage documentPageObject)
        {
            if (documentPageObject == null)
            {
                throw new ArgumentNullException("documentPageObject");
            }

            // The page writer must be open before anything is written; every later step writes to
            // CurrentPageWriter.
            this.RenderState.OpenPageWriter(this.RenderOptions, documentPageObject);

            this.WritePageHeader(documentPageObject);
            this.RenderState.CurrentPageWriter.WriteLine("<body>");

            // A page that holds the table of contents gets no page header, so it does not link
            // back to itself.
            if (!documentPageObject.ContainsToc && this.RenderOptions.EmitPageHeaders)
            {
                this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""pageheader"">");
                this.RenderState.CurrentPageWriter.WriteLine(@"<table width=""100%""><tr><td>");

                // The document title is escaped, so markup characters in it show as text.
                this.RenderState.CurrentPageWriter.WriteLine(Sanitize(this.RenderState.Document.Title));

                if (this.ShouldRenderTocLink)
                {
                    this.RenderState.CurrentPageWriter.WriteLine(@"</td><td align=""center"">");
                    this.RenderState.CurrentPageWriter.WriteLine(@"<a href=""index.html"">" + ImageResources.HtmlRenderer_Back_to_TOC + "</a>");
                }

                this.RenderState.CurrentPageWriter.WriteLine(@"</td><td align=""right"">");
                this.RenderState.CurrentPageWriter.WriteLine(Sanitize(documentPageObject.FirstTopicTitle));
                this.RenderState.CurrentPageWriter.WriteLine("</td></tr></table>");
                this.RenderState.CurrentPageWriter.WriteLine("</div>");
            }

            this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""content"">");

            // The breadcrumb is built from the first topic only; a page with no topics, or a null
            // topic list, gets no breadcrumb.
            Topic topic = documentPageObject.Topics != null ? documentPageObject.Topics.FirstOrDefault() : null;

            if (topic != null)
            {
                this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""breadcrumb"">");

                var breadcrumbTopics = new List<Topic>();

                // Add the tpics to the list in reverse order.
                while (topic != null)
                {
                    // Inserting at the front turns the walk up the parents into root-first order;
                    // for a chain A > B > C this gives [A, B, C].
                    breadcrumbTopics.Insert(0, topic);

                    topic = topic.ParentTopic;
                }

                this.RenderState.CurrentPageWriter.Write(ImageResources.HtmlRenderer_BreadcrumbHeading + "&nbsp;");

                // Every ancestor becomes a link, while the last entry, the page's own topic, is
                // written as plain text.
                for (int i = 0; i < breadcrumbTopics.Count - 1; i++)
                {
                    var link = new TopicLink(breadcrumbTopics[i]);
                    // A link is built with no parent topic, so PreRender for TopicLink always
                    // takes the path to another page, prefixed with RootLink.
                    this.PreRender(link);
                    this.PostRender(link);
                    this.RenderState.CurrentPageWriter.Write("&nbsp;&raquo;&nbsp;");
                }

                this.RenderState.CurrentPageWriter.Write(Sanitize(breadcrumbTopics[breadcrumbTopics.Count - 1].Title));
                this.RenderState.CurrentPageWriter.WriteLine("</div>");
            }
        }

        /// <summary>
        /// Begin a list.
        /// </summary>
        /// <param name="listObject">List to render.</param>
        public override void PreRender(List listObject)
        {
            if (listObject == null)
            {
                throw new ArgumentNullException("listObject");
            }

            switch (listObject.Style)
            {
                case GarbeNix.DocumentGen.Enumerations.ListStyle.Unordered:
                    // Only a collapsible root gets the mktree class, which the tree script uses to
                    // make the list foldable.
                    this.RenderState.CurrentPageWriter.WriteLine(listObject.IsCollapsibleRoot ? @"<ul class=""mktree"">" : @"<ul>");
                    break;

                case GarbeNix.DocumentGen.Enumerations.ListStyle.Ordered:
                    this.RenderState.CurrentPageWriter.WriteLine(listObject.IsCollapsibleRoot ? @"<ol class=""mktree"">" : @"<ol>");
                    break;
            }
        }

        /// <summary>
        /// Begin a list item.
        /// </summary>
        /// <param name="listItemObject">List item to render.</param>
        public override void PreRender(ListItem listItemObject)
        {
            this.RenderState.CurrentPageWriter.Write("<li>");
        }

        /// <summary>
        /// Begin a paragraph.
        /// </summary>
        /// <param name="paragraphObject">Paragraph to render.</param>
        public override void PreRender(Paragraph paragraphObject)
        {
            if (paragraphObject == null)
            {
                throw new ArgumentNullException("paragraphObject");
            }

            if (!paragraphObject.IsBareSegment)
            {
                this.RenderState.CurrentPageWriter.Write("<p>");
            }

            if (paragraphObject.IsBold)
            {
                this.RenderState.CurrentPageWriter.Write("<strong>");
            }

            // The paragraph text is written here, inside the opening tags, so children rendered
            // after it follow the text.
            this.RenderState.CurrentPageWriter.Write(Sanitize(paragraphObject.Text));
        }

        /// <summary>
        /// Begin a table.
        /// </summary>
        /// <param name="tableObject">Table to render.</param>
        public override void PreRender(Table tableObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("<table>");
        }

        /// <summary>
        /// Begin a table row.
        /// </summary>
        /// <param name="tableRowObject">Table row to render.</param>
        public override void PreRender(TableRow tableRowObject)
        {
            this.RenderState.CurrentPageWriter.WriteLine("<tr>");
        }

        /// <summary>
        /// Begin a table header cell.
        /// </summary>
        /// <param name="tableHeaderCellObject">Header cell to render.</param>
        public override void PreRender(TableHeaderCell tableHeaderCellObject)
        {
            this.RenderState.CurrentPageWriter.Write("<th>");
        }

        /// <summary>
        /// Begin a table data cell.
        /// </summary>
        /// <param name="tableDataCellObject">Data cell to render.</param>
        public override void PreRender(TableDataCell tableDataCellObject)
        {
            this.RenderState.CurrentPageWriter.Write("<td>");
        }

        /// <summary>
        /// Begin a table of contents.
        /// </summary>
        /// <param name="tableOfContentsObject">Table of contents to render.</param>
        public override void PreRender(TableOfContents tableOfContentsObject)
        {
            if (tableOfContentsObject == null)
            {
                throw new ArgumentNullException("tableOfContentsObject");
            }

            this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""topicHeading"">");
            this.RenderState.CurrentPageWriter.WriteLine(@"<h1>" + Sanitize(tableOfContentsObject.Title) + "</h1>");
            this.RenderState.CurrentPageWriter.WriteLine("</div>");

            // Start the list at the root list level.
            this.RenderState.CurrentPageWriter.WriteLine(this.RenderOptions.UseCollapsibleToc ? @"<ul class=""mktree"">" : @"<ul>");

            // Depth starts at 1, matching the root list; afterFirst stops the first entry from
            // closing an item that was never opened.
            int indexDepth = 1;
            bool afterFirst = true;

            foreach (Topic tocEntry in tableOfContentsObject.TopicList)
            {
                int tocEntryIndexDepth = tocEntry.IndexDepth;

                // Moving up the tree closes the open item, then a list and item for each level
                // left. For example, going from depth 3 to depth 1 closes the depth-3 item, the
                // depth-3 list with the depth-2 item, and the depth-2 list with the depth-1 item.
                if (tocEntryIndexDepth < indexDepth)
                {
                    // Close the previous items at this level.
                    this.RenderState.CurrentPageWriter.WriteLine("</li>");

                    // Close the previous list at the old level.
                    this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (indexDepth - 1) * 2) + "</ul>");

                    // Close the previous ist item at the old level.
                    this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (indexDepth - 1) * 2) + "</li>");

                    // Close a list for each subsequence level
                    for (int i = indexDepth - 1; i > tocEntryIndexDepth; i--)
                    {
                        // Close the list at the subsequent level.
                        this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (i - 1) * 2) + "</ul>");

                        // End the list item at the subsequent level.
                        this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (i - 1) * 2) + "</li>");
                    }
                }
                else if (tocEntryIndexDepth == indexDepth && !afterFirst)
                {
                    // Close the current item at this level.
                    this.RenderState.CurrentPageWriter.WriteLine("</li>");
                }
                else if (tocEntryIndexDepth > indexDepth)
                {
                    // A deeper entry opens a nested list inside the still-open parent item; only
                    // one level is opened even when the depth rises by more than one.
                    this.RenderState.CurrentPageWriter.WriteLine();

                    // Start the list at the child level.
                    this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (tocEntryIndexDepth - 1) * 2) + "<ul>");
                }

                afterFirst = false;

                // Start a new list item.
                this.RenderState.CurrentPageWriter.Write(new string(' ', tocEntryIndexDepth * 2) + "<li>");

                // Emit the Toc topic link.
                string htmlLinkFilename = this.RenderState.GetHtmlLinkFileName(tocEntry.PageObject).Replace(" ", "%20");

                // Only the title is escaped; IndexString is written as it is.
                string tempString = this.RenderOptions.EmitOutliningNumbers
                                        ? tocEntry.IndexString + " " + Sanitize(tocEntry.Title)
                                        : Sanitize(tocEntry.Title);

                // The anchor is "topic" plus the index with dots changed to underscores, for
                // example 1.2.3 gives #topic1_2_3. This must match the id written in PreRender for
                // Topic.
                this.RenderState.CurrentPageWriter.Write("<a href=\"" + htmlLinkFilename + "#topic" + tocEntry.IndexString.Replace(".", "_") + "\">");
                this.WriteTopicImage(tocEntry, this.RenderState.CurrentPageWriter, false);
                this.RenderState.CurrentPageWriter.Write(tempString + "</a>");

                // The remembered depth decides how many levels the next entry, or the closing code
                // below, must unwind.
                indexDepth = tocEntryIndexDepth;
            }

            // Close an item ending at the last index depth.
            if (!afterFirst)
            {
                this.RenderState.CurrentPageWriter.WriteLine("</li>");
            }

            // Close the final list, ending at the last index depth.
            if (indexDepth > 1)
            {
                this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (indexDepth - 1) * 2) + "</ul>");

                // Close an item ending at the last index depth.
                this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (indexDepth - 1) * 2) + "</li>");
            }

            // Unwinds the remaining levels down to depth 1. The outer root list itself is closed
            // in PostRender for the table of contents.
            for (int i = indexDepth - 1; i > 1; i--)
            {
                // Close the final list, recursing to the zero index depth.
                this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (i - 1) * 2) + "</ul>");

                // Close an item recursing to the zero index depth.
                this.RenderState.CurrentPageWriter.WriteLine(new string(' ', (i - 1) * 2) + "</li>");
            }
        }

        /// <summary>
        /// Begin a header.
        /// </summary>
        /// <param name="header">Header to render.</param>
        public override void PreRender(Header header)
        {
            if (header == null)
            {
                throw new ArgumentNullException("header");
            }

            // The header sits one level below its topic's heading and is clamped to h1 to h6, for
            // example a depth-6 topic gives h6, not h7.
            int tagValue = header.ParentTopic.IndexDepth + 1;
            string tag = "h" + Math.Max(Math.Min(tagValue, 6), 1).ToString(CultureInfo.InvariantCulture);
            this.RenderState.CurrentPageWriter.WriteLine("<" + tag + ">" + Sanitize(header.Text) + "</" + tag + ">");
        }

        /// <summary>
        /// Begin a topic.
        /// </summary>
        /// <param name="topicObject">Topic to render.</param>
        public override void PreRender(Topic topicObject)
        {
            if (topicObject == null)
            {
                throw new ArgumentNullException("topicObject");
            }

            // A heading block is written only for outlined topics or those with a title; the
            // topicContent div below is always opened.
            if (topicObject.IsOutlined || !string.IsNullOrEmpty(topicObject.Title))
            {
                this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""topicHeading"">");

                if (topicObject.IsOutlined)
                {
                    // This anchor id is the target of the TOC and topic links, built with the same
                    // dot-to-underscore rule.
                    this.RenderState.CurrentPageWriter.WriteLine("<a id=\"topic" + topicObject.IndexString.Replace(".", "_") + "\"></a>");
                }

                int tag = topicObject.IndexDepth;

                // Depth is capped at 6 because HTML has no h7. It is not raised to at least 1, so
                // a depth of 0 or less gives an invalid tag.
                if (tag >= 7)
                {
                    tag = 6;
                }

                string tagBegin = "<h" + tag.ToString(CultureInfo.InvariantCulture) + ">";
                string tagEnd = "</h" + tag.ToString(CultureInfo.InvariantCulture) + ">";

                this.RenderState.CurrentPageWriter.Write(tagBegin);
                // Topics at heading level 3 or above use the large icon.
                this.WriteTopicImage(topicObject, this.RenderState.CurrentPageWriter, tag <= 3);
                if (topicObject.IsOutlined && this.RenderOptions.EmitOutliningNumbers)
                {
                    this.RenderState.CurrentPageWriter.WriteLine(topicObject.IndexString + " " + Sanitize(topicObject.Title) + tagEnd);
                }
                else
                {
                    this.RenderState.CurrentPageWriter.WriteLine(Sanitize(topicObject.Title) + tagEnd);
                }
                
                this.RenderState.CurrentPageWriter.WriteLine("</div>");
            }

            // A pending table of contents is rendered once, under the first topic heading after
            // the request, and the flag is then cleared.
            if (this.RenderState.InjectToc)
            {
                var toc = new TableOfContents(ImageResources.HtmlRenderer_Contents);
                toc.PreRender(this, this.RenderState);
                toc.PostRender(this, this.RenderState);
                this.RenderState.InjectToc = false;
            }

            this.RenderState.CurrentPageWriter.WriteLine(@"<div class=""topicContent"">");
        }

        /// <summary>
        /// Begin a topic link.
        /// </summary>
        /// <param name="topicLinkObject">Topic link to render.</param>
        public override void PreRender(TopicLink topicLinkObject)
        {
            if (topicLinkObject == null)
            {
                throw new ArgumentNullException("topicLinkObject");
            }

            Topic targetTopic = topicLinkObject.TargetObject;

            // A link with no target writes nothing, not even its text.
            if (targetTopic != null)
            {
                if (targetTopic.PageObject != null)
                {
                    Topic containingTopic = topicLinkObject.ParentTopic;

                    // Render a comppletely local link if the link and target topic are contained
                    // on the same page.
                    if (containingTopic != null && targetTopic.PageObject == containingTopic.PageObject)
                    {
                        this.RenderState.CurrentPageWriter.Write(
                            "<a href=\"#topic" + targetTopic.IndexString.Replace(".", "_") + "\">");
                    }
                    else
                    {
                        // Spaces in file names are escaped as %20 so the href stays a single valid
                        // URL.
                        string htmlLinkFilename = this.RenderState.GetHtmlLinkFileName(targetTopic.PageObject).Replace(" ", "%20");
                        string linkFilename = this.RenderState.RootLink + htmlLinkFilename;

                        this.RenderState.CurrentPageWriter.Write(
                            "<a href=\"" + linkFilename + "#topic" + targetTopic.IndexString.Replace(".", "_") + "\">");
                    }

                    this.RenderState.CurrentPageWriter.Write(Sanitize(topicLinkObject.Text));
                    this.RenderState.CurrentPageWriter.Write("</a>");
                }
                else
                {
                    // A target that has no page is shown as plain text without a link.
                    this.RenderState.CurrentPageWriter.Write(Sanitize(topicLinkObject.Text));
                }
            }
        }

        /// <summary>
        /// Begin an image.
        /// </summary>
        /// <param name="imageObject">Image to render.</param>
        public override void PreRender(DocumentImage imageObject)
        {
            if (imageObject == null)
            {
                throw new ArgumentNullException("imageObject");
            }

            Image image = imageObject.Image;
            string imageTag = this.GetImageTag(image, imageObject.RepeatKey);

            this.RenderState.CurrentPageWriter.Write(imageTag);
        }

        /// <summary>
        /// Pre render a place holder object.
        /// </summary>
        /// <param name="placeholder">Place holder object.</param>
        public override void PreRender(Placeholder placeholder)
        {
            if (placeholder == null)
            {
                throw new ArgumentNullException("placeholder");
            }

            // Id, class and the attribute values are written without escaping, so quotes in them
            // would break the tag.
            string id = string.Format(CultureInfo.InvariantCulture, " {0}=\"{1}\"", "id", placeholder.Id);
            string className = string.Format(CultureInfo.InvariantCulture, " {0}=\"{1}\"", "class", placeholder.Class);

            string attributesText = string.Empty;

            placeholder.Attributes.ToList().Each(a => attributesText += string.Format(CultureInfo.InvariantCulture, " {0}=\"{1}\"", a.Key, a.Value));

            this.RenderState.CurrentPageWriter.WriteLine("<div" + id + className + attributesText + ">");
        }

        /// <summary>
        /// Begin a code segment.
        /// </summary>
        /// <param name="codeSegmentObject">Code segment to render.</param>
        public override void PreRender(CodeSegment codeSegmentObject)
        {
            if (codeSegmentObject == null)
            {
                throw new ArgumentNullException("codeSegmentObject");
            }

            this.RenderState.CurrentPageWriter.Write(@"<pre><code class=""codesegment"">");

            foreach (var textSpan in codeSegmentObject.TextSpans)
            {
                // OutlineText spans are written without a wrapper span; every other style uses its
                // enum name as the CSS class.
                if (textSpan.Style != GarbeNix.DocumentGen.Enumerations.HighlightingStyle.OutlineText)
                {
                    this.RenderState.CurrentPageWriter.Write("<span class=\"" + textSpan.Style + "\">");
                }

                this.RenderState.CurrentPageWriter.Write(Sanitize(textSpan.Text));

                if (textSpan.Style != GarbeNix.DocumentGen.Enumerations.HighlightingStyle.OutlineText)
                {
                    this.RenderState.CurrentPageWriter.Write("</span>");
                }
            }
        }

        /// <summary>
        /// Sanitize an output string for this renderer.
        /// </summary>
        /// <param name="value">Value to sanitize.</param>
        /// <returns>Sanitized value.</returns>
        protected static string Sanitize(string value)
        {
            // Null passes through as null, and TextWriter writes nothing for it.
            if (value == null)
            {
                return null;
            }

            // The ampersand must be replaced first; otherwise the & in &lt; and &gt; would be
            // escaped again into &amp;lt;.
            if (value.Contains("&"))
            {
                value = value.Replace("&", "&amp;");
            }

            if (value.Contains("<"))
            {
                value = value.Replace("<", "&lt;");
            }

            if (value.Contains(">"))
            {
                value = value.Replace(">", "&gt;");
            }

            return value;
        }

        /// <summary>
        /// Create a new render state object.
        /// </summary>
        /// <param name="document">Document to render.</param>
        /// <returns>New render state</returns>
        protected override HtmlRenderState CreateNewRenderState(Document document)
        {
            return new HtmlRenderState(document, true);
        }

        /// <summary>
        /// Get an image tag for an image.
        /// </summary>
        /// <param name="image">Image to process.</param>
        /// <param name="repeatKey">Repeat key to used if image will be repeated.</param>
        /// <returns>Image tag.</returns>
        protected string GetImageTag(Image image, string repeatKey)
        {
            if (image == null)
            {
                throw new ArgumentNullException("image");
            }

            // The state writes the image file and returns its name; the repeat key lets a repeated
            // image share one file.
            string imageFilename = this.RenderState.WriteImage(this.RenderOptions, image, repeatKey);
            string linkFilename = this.RenderState.RootLink + imageFilename;
            // Width and height come from the image itself, so the page can lay out before the
            // image loads.
            return string.Format(
                CultureInfo.InvariantCulture,
                @"<img src=""{0}"" width=""{1}"" height=""{2}"" border=""0"" />",
                linkFilename,
                image.Width,
                image.Height);
        }

        /// <summary>
        /// Initialize rendering.
        /// </summary>
        protected override void InitializeRender()
        {
            base.InitializeRender();

            if (this.RenderOptions.CleanOutputFolder)
            {
                // Path already ends in a backslash, so this gives a doubled separator, which
                // Windows path handling accepts.
                string imageFolder = this.RenderOptions.Path + @"\images";
                if (Directory.Exists(imageFolder))
                {
                    // Files that cannot be deleted because they are locked or denied are skipped,
                    // so cleaning never stops the render.
                    Directory.GetFiles(imageFolder, "*.*").Each(TryDeleteFile);
                }

                foreach (string file in Directory.GetFiles(this.RenderOptions.Path, "*.html"))
                {
                    string fileName;
                    try
                    {
                        fileName = Path.GetFileName(file);
                    }
                    catch (ArgumentException)
                    {
                        continue;
                    }

                    // This is the same name rule as IsHtmlOutputFolder, so only files this
                    // renderer produces are deleted.
                    if (fileName != null && (string.Equals(fileName, "default.html", StringComparison.OrdinalIgnoreCase)
                        || string.Equals(fileName, "index.html", StringComparison.OrdinalIgnoreCase)
                        || string.Equals(fileName, "_toc.html", StringComparison.OrdinalIgnoreCase)
                        || (fileName.Length > 6 && fileName.Take(6).All(char.IsDigit))))
                    {
                        TryDeleteFile(file);
                    }
                }
            }
        }

        /// <summary>
        /// Write the page header.
        /// </summary>
        /// <param name="documentPageObject">Document page to render.</param>
        protected virtual void WritePageHeader(DocumentPage documentPageObject)
        {
            if (documentPageObject == null)
            {
                throw new ArgumentNullException("documentPageObject");
            }

            this.RenderState.CurrentPageWriter.WriteLine(@"<?xml version=""1.0"" encoding=""UTF-8""?>");
            this.RenderState.CurrentPageWriter.WriteLine(
                @"<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Strict//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd"">");
            this.RenderState.CurrentPageWriter.WriteLine(
                @"<html xmlns=""http://www.w3.org/1999/xhtml"" lang=""en"" xml:lang=""en"">");
            this.RenderState.CurrentPageWriter.WriteLine("<head>");
            // The script path is relative to the page, while the style sheet link is prefixed with
            // RootLink.
            this.RenderState.CurrentPageWriter.WriteLine(@"<script type=""text/javaScript"" src=""script/mktree.js""></script>");
            this.RenderState.CurrentPageWriter.WriteLine(
                @"<link rel=""STYLESHEET"" type=""text/css"" href=""" + this.RenderState.RootLink
                + this.RenderOptions.StyleSheet + @""" />");
            // The document and page titles are joined before escaping, so both are escaped
            // together.
            this.RenderState.CurrentPageWriter.WriteLine(
                "<title>" + Sanitize(this.RenderState.Document.Title + " : " + documentPageObject.Title) + "</title>");
            this.RenderState.CurrentPageWriter.WriteLine("</head>");
        }

        /// <summary>
        /// Write a topic image.
        /// </summary>
        /// <param name="topic">Topic to render.</param>
        /// <param name="writer">Writer to write to.</param>
        /// <param name="isLarge">Use large image.</param>
        protected void WriteTopicImage(Topic topic, TextWriter writer, bool isLarge)
        {
            if (topic == null)
            {
                throw new ArgumentNullException("topic");
            }

            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (isLarge)
            {
                WriteTopicImage(topic, writer, tti => tti.LargeImage, tti => tti.LargeRepeatKey);
            }
            else
            {
                WriteTopicImage(topic, writer, tti => tti.SmallImage, tti => tti.SmallRepeatKey);
            }
        }

        /// <summary>
        /// Deletion is best effort: access and IO failures are swallowed; any other exception still
        /// propagates.
        /// </summary>
        private static void TryDeleteFile(string fileName)
        {
            try
            {
                File.Delete(fileName);
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (IOException)
            {
            }
        }

        private void WriteTopicImage(Topic topic, TextWriter writer, Func<TopicImage, Image> imageSelector, Func<TopicImage, string> repeatKeySelector)
        {
            // A topic's own image wins; otherwise a topic with subtopics gets the book image and a
            // leaf topic gets the page image.
            if (topic.TopicImage != null)
            {
                writer.Write(this.GetImageTag(imageSelector(topic.TopicImage), repeatKeySelector(topic.TopicImage)));
            }
            else if (topic.TopicList != null && topic.TopicList.Count > 0)
            {
                writer.Write(this.GetImageTag(imageSelector(BookTopicImage), repeatKeySelector(BookTopicImage)));
            }
            else
            {
                writer.Write(this.GetImageTag(imageSelector(PageTopicImage), repeatKeySelector(PageTopicImage)));
            }

            // A non-breaking space keeps the icon and the following title apart.
            writer.Write("&nbsp;");
        }
    }
}
