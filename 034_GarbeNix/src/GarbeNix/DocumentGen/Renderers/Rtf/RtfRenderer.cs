using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Text;
using App.Support;
using GarbeNix.DocumentGen.Enumerations;

namespace GarbeNix.DocumentGen.Renderers.Rtf
{
    /// <summary>
    /// A renderer to render a converted <see cref="Document"/> to Rich Text Format.
    /// </summary>
    [Localizable(false)]
    public class RtfRenderer : Renderer<RtfRenderOptions, RtfRenderState>
    {
        #region Class Members

        /// <summary>
        /// tagged classifications of invalid RTF characters, indexed by their ACII code, for
        /// performance reasons.
        /// </summary>
        private static readonly bool[] InvalidRtfChars;

        /// <summary>
        /// Initializes the <see cref="RtfRenderer"/> class.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Performance",
            "CA1810:InitializeReferenceTypeStaticFieldsInline",
            Justification = "Makes for a very ugly initializer")]
        static RtfRenderer()
        {
            InvalidRtfChars = new bool[32];

            for (int i = 0; i <= 8; i++)
            {
                InvalidRtfChars[i] = true;
            }

            for (int i = 11; i <= 12; i++)
            {
                InvalidRtfChars[i] = true;
            }

            for (int i = 14; i <= 31; i++)
            {
                InvalidRtfChars[i] = true;
            }
        }

        #endregion

        #region Instance Members

        /// <summary>
        /// The list style and item counter of each enclosing list while a nested list is rendered.
        /// </summary>
        private readonly Stack<KeyValuePair<ListStyle, int>> enclosingListStates = new Stack<KeyValuePair<ListStyle, int>>();

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfRenderer"/> class.
        /// </summary>
        /// <param name="options">The <see cref="RtfRenderOptions"/> to use for creation, formatting, and other options during rendering.</param>
        /// <exception cref="ArgumentNullException"><paramref name="options"/> is <see langword="null"/>.</exception>
        public RtfRenderer(RtfRenderOptions options)
            : base(options)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this renderer has a post render cleanup stage.
        /// </summary>
        public override bool HasFinalizationStage
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the name of the renderer type.
        /// </summary>
        /// <value>The name of the renderer type.</value>
        public override string RendererTypeName
        {
            get
            {
                return ImageResources.RtfRenderer_RTF;
            }
        }

        /// <summary>
        /// Emits appropriate header text, initialization configurations, and other data
        /// appropriate to the beginning of a converted rich text format document.
        /// </summary>
        public override void BeginDocument()
        {
            RenderState.OpenDocumentWriter(RenderOptions);
            RenderState.CurrentDocumentWriter.WriteLine(@"{\rtf1\fbidis\ansi\ansicpg1255\deff0\deflang1037");
            RenderState.CurrentDocumentWriter.WriteLine(@"{\fonttbl{\f0\fnil\fcharset0Tahoma;\f1\fnil\fcharset0Lucida Console;}}");
            RenderState.CurrentDocumentWriter.WriteLine("{" + @"\colortbl;" + 
                ColorExtensions.ToRtfColorString(RenderOptions.DocumentTextColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.TableHeaderBackgroundColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.TableBodyBackgroundColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.LinkColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.KeywordColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.FunctionColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.OperatorColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.CommentColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.IdentifierColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.StringColor) + @";" + 
                ColorExtensions.ToRtfColorString(RenderOptions.NumberColor) + @";}");
            RenderState.CurrentDocumentWriter.WriteLine(@"\viewkind4\uc1\pard\ltrpar\fs16\cf1 ");
        }

        /// <summary>
        /// Emits appropriate footer text, clean up routines, and other data the renderer
        /// determines based on the options set in <see cref="Renderer{TRenderOptions,TRenderState}.RenderOptions"/>,
        /// <see cref="Renderer{TRenderOptions,TRenderState}.RenderState"/>, and information
        /// gathered during the <see cref="Converters.Converter{TConverterOptions,TConverterState}.PreviewDocument"/> stage.
        /// </summary>
        public override void EndDocument()
        {
            RenderState.CurrentDocumentWriter.WriteLine("}");
            RenderState.CloseDocumentWriter();

            CompletedSuccessfully = true;
        }

        /// <summary>
        /// Called after an <see cref="DocumentPage"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="documentPageObject">The <see cref="DocumentPage"/> just processed by the converter.</param>
        /// <remarks><para>
        /// Most of the work of post-rendering is performed by <see cref="Renderer{TRenderOptions,TRenderState}.ProcessDocumentObject"/>,
        /// which calls the appropriate pre- and post-render functions, then recurses through the
        /// child <see cref="DocumentObject"/> hierarchy.
        /// </para></remarks>
        public override void PostRender(DocumentPage documentPageObject)
        {
        }

        /// <summary>
        /// Called after a <see cref="List"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="listObject">The <see cref="List"/> just processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="listObject"/> is <see langword="null"/>.</exception>
        public override void PostRender(List listObject)
        {
            if (listObject == null)
            {
                throw new ArgumentNullException("listObject");
            }

            if (RenderState.CurrentListLevel == 1 && listObject.ParentObject.ObjectType == DocumentObjectType.Topic)
            {
                RenderState.CurrentDocumentWriter.WriteLine(@"\par ");
            }

            var enclosingState = enclosingListStates.Pop();
            RenderState.CurrentListStyle = enclosingState.Key;
            RenderState.CurrentListItem = enclosingState.Value;
            RenderState.CurrentListLevel--;
        }

        /// <summary>
        /// Called after a <see cref="ListItem"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="listItemObject">The <see cref="ListItem"/> just processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="listItemObject"/> is <see langword="null"/>.</exception>
        public override void PostRender(ListItem listItemObject)
        {
            if (listItemObject == null)
            {
                throw new ArgumentNullException("listItemObject");
            }

            var list = listItemObject.ParentObject;

            // Check that the last item in the list isn't this list item, that way we don't
            // introduce a blank new line.
            if (RenderState.CurrentListLevel > 1 && list.IndexOf(listItemObject) == list.Count - 1)
            {
                return;
            }

            RenderState.CurrentDocumentWriter.WriteLine(@"\par ");
        }

        /// <summary>
        /// Called after a <see cref="Paragraph"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="paragraphObject">The <see cref="Paragraph"/> just processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="paragraphObject"/> is <see langword="null"/>.</exception>
        /// <exception cref="RenderRecursionException">the renderer determines that it has been attempting unsuccessfully to
        /// process a circular <see cref="DocumentObject"/> tree.</exception>
        public override void PostRender(Paragraph paragraphObject)
        {
            if (paragraphObject == null)
            {
                throw new ArgumentNullException("paragraphObject");
            }

            if (!paragraphObject.IsBareSegment && !(paragraphObject.ParentObject is TableCell))
            {
                RenderState.CurrentDocumentWriter.WriteLine(@"\par \par ");
            }
        }

        /// <summary>
        /// Called after a <see cref="Table"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableObject">The <see cref="Table"/> just processed by the converter.</param>
        public override void PostRender(Table tableObject)
        {
            RenderState.CurrentDocumentWriter.WriteLine(@"} \par ");
        }

        /// <summary>
        /// Called after a <see cref="TableRow"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableRowObject">The <see cref="TableRow"/> just processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="tableRowObject"/> is <see langword="null"/>.</exception>
        public override void PostRender(TableRow tableRowObject)
        {
            if (tableRowObject == null)
            {
                throw new ArgumentNullException("tableRowObject");
            }

            Table parentTable = tableRowObject.ParentObject as Table;
            if (parentTable != null && parentTable.IndexOf(tableRowObject) == parentTable.Count - 1)
            {
                RenderState.CurrentDocumentWriter.Write(@"\lastrow");
            }

            RenderState.CurrentDocumentWriter.WriteLine(@"\row }");
        }

        /// <summary>
        /// Called after a <see cref="TableHeaderCell"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableHeaderCellObject">The <see cref="TableHeaderCell"/> just processed by the converter.</param>
        public override void PostRender(TableHeaderCell tableHeaderCellObject)
        {
            RenderState.CurrentDocumentWriter.Write(@"\b0\cell ");
        }

        /// <summary>
        /// Called after a <see cref="TableDataCell"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableDataCellObject">The <see cref="TableDataCell"/> just processed by the converter.</param>
        public override void PostRender(TableDataCell tableDataCellObject)
        {
            RenderState.CurrentDocumentWriter.Write(@"\cell ");
        }

        /// <summary>
        /// Called after a <see cref="TableOfContents"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableOfContentsObject">The <see cref="TableOfContents"/> just processed by the converter.</param>
        public override void PostRender(TableOfContents tableOfContentsObject)
        {
        }

        /// <summary>
        /// Called after a <see cref="Header"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="header">The <see cref="Header"/> just processed by the converter.</param>
        public override void PostRender(Header header)
        {
        }

        /// <summary>
        /// Called after a <see cref="Topic"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="topicObject">The <see cref="Topic"/> just processed by the converter.</param>
        public override void PostRender(Topic topicObject)
        {
        }

        /// <summary>
        /// Called after a <see cref="TopicLink"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="topicLinkObject">The <see cref="TopicLink"/> just processed by the converter.</param>
        public override void PostRender(TopicLink topicLinkObject)
        {
            // The Text string gets emitted by PreRender
        }

        /// <summary>
        /// Called after a <see cref="DocumentImage"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="imageObject">The <see cref="DocumentImage"/> just processed by the converter.</param>
        public override void PostRender(DocumentImage imageObject)
        {
        }

        /// <summary>
        /// Called after a <see cref="CodeSegment"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="codeSegmentObject">The <see cref="CodeSegment"/> to render.</param>
        public override void PostRender(CodeSegment codeSegmentObject)
        {
            RenderState.CurrentDocumentWriter.Write(@"\par \par ");
        }

        /// <summary>
        /// Called after a <see cref="Placeholder"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="placeholder">The <see cref="Placeholder"/> just processed by the converter.</param>
        public override void PostRender(Placeholder placeholder)
        {
        }

        /// <summary>
        /// Called before an <see cref="DocumentPage"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="documentPageObject">The <see cref="DocumentPage"/> about to be processed.</param>
        /// <remarks><para>
        /// Most of the work of pre-rendering is performed by <see cref="Renderer{TRenderOptions,TRenderState}.ProcessDocumentObject"/>,
        /// which calls the appropriate pre- and post-render functions, then recurses through the
        /// child <see cref="DocumentObject"/> hierarchy.
        /// </para></remarks>
        public override void PreRender(DocumentPage documentPageObject)
        {
            if (RenderState.FirstPageEmitted)
            {
                RenderState.CurrentDocumentWriter.WriteLine(@"\page");
            }

            RenderState.FirstPageEmitted = true;
        }

        /// <summary>
        /// Called before a <see cref="List"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="listObject">The <see cref="List"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="listObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(List listObject)
        {
            if (listObject == null)
            {
                throw new ArgumentNullException("listObject");
            }

            enclosingListStates.Push(new KeyValuePair<ListStyle, int>(RenderState.CurrentListStyle, RenderState.CurrentListItem));
            RenderState.CurrentListStyle = listObject.Style;
            RenderState.CurrentListItem = 0;
            RenderState.CurrentListLevel++;

            if (RenderState.CurrentListLevel > 1)
            {
                RenderState.CurrentDocumentWriter.WriteLine(@"\par ");
            }
        }

        /// <summary>
        /// Called before a <see cref="ListItem"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="listItemObject">The <see cref="ListItem"/> about to be processed by the converter.</param>
        public override void PreRender(ListItem listItemObject)
        {
            if (RenderState.CurrentListStyle == ListStyle.Ordered)
            {
                RenderState.CurrentListItem++;
                RenderState.CurrentDocumentWriter.Write(@"\cf1 " + RenderState.CurrentListItem.ToString(CultureInfo.InvariantCulture) + ". ");
            }
            else
            {
                for (int i = 0; i < RenderState.CurrentListLevel - 1; i++)
                {
                    RenderState.CurrentDocumentWriter.Write(@"\tab ");
                }
                RenderState.CurrentDocumentWriter.Write(@"\bullet\cf1  ");
            }
        }

        /// <summary>
        /// Called before a <see cref="Paragraph"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="paragraphObject">The <see cref="Paragraph"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="paragraphObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(Paragraph paragraphObject)
        {
            if (paragraphObject == null)
            {
                throw new ArgumentNullException("paragraphObject");
            }

            RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(paragraphObject.Text));
        }

        /// <summary>
        /// Called before a <see cref="Table"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableObject">The <see cref="Table"/> about to be processed by the converter.</param>
        public override void PreRender(Table tableObject)
        {
            RenderState.CurrentDocumentWriter.WriteLine("{");
        }

        /// <summary>
        /// Called before a <see cref="TableRow"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableRowObject">The <see cref="TableRow"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="tableRowObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(TableRow tableRowObject)
        {
            if (tableRowObject == null)
            {
                throw new ArgumentNullException("tableRowObject");
            }

            RenderState.CurrentDocumentWriter.WriteLine(@"{\trowd\trautofit1\trpaddl108\trpaddr108\trpaddfl3\trpaddft3\trpaddfb3\trpaddfr3");

            int cellColor = 3;
            if (tableRowObject.ContainsHeaderCells)
            {
                cellColor = 2;
            }

            // The cells share out evenly the 8640-twip text width of RTF's default page (12240 wide, 1800 margins).
            for (int i = 1; i <= tableRowObject.Count; i++)
            {
                RenderState.CurrentDocumentWriter.WriteLine(@"\clbrdrt\clbrdrl\clbrdrb\clbrdrr\clcbpat" + cellColor.ToString(CultureInfo.InvariantCulture) + @"\cellx" + (i * 8640 / tableRowObject.Count).ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>
        /// Called before a <see cref="TableHeaderCell"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableHeaderCellObject">The <see cref="TableHeaderCell"/> about to be processed by the converter.</param>
        public override void PreRender(TableHeaderCell tableHeaderCellObject)
        {
            RenderState.CurrentDocumentWriter.WriteLine(@"\intbl\clcbpat1\clshdrawnil\b\cf1 ");
        }

        /// <summary>
        /// Called before a <see cref="TableDataCell"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableDataCellObject">The <see cref="TableDataCell"/> about to be processed by the converter.</param>
        public override void PreRender(TableDataCell tableDataCellObject)
        {
            RenderState.CurrentDocumentWriter.Write(@"\intbl\cf1 ");
        }

        /// <summary>
        /// Called before a <see cref="TableOfContents"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="tableOfContentsObject">The <see cref="TableOfContents"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="tableOfContentsObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(TableOfContents tableOfContentsObject)
        {
            if (tableOfContentsObject == null)
            {
                throw new ArgumentNullException("tableOfContentsObject");
            }
            RenderState.CurrentDocumentWriter.Write(@"\b\fs28 ");
            RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(tableOfContentsObject.Title));
            RenderState.CurrentDocumentWriter.WriteLine(@"\b0\fs16\par \par ");

            foreach (Topic topic in tableOfContentsObject.TopicList)
            {
                var topicIndex = RenderOptions.EmitOutliningNumbers
                                     ? topic.IndexString + " " +
                                       EscapeInvalidRtfCharacters(topic.Title)
                                     : EscapeInvalidRtfCharacters(topic.Title);
                            
                RenderState.CurrentDocumentWriter
                    .Write(@"{\field {\*\fldinst { HYPERLINK \\l ""_" +
                           topic.IndexString.Replace(".", "_") +
                           @""" }}{\fldrslt {\cf4 " +
                           topicIndex +
                           @"}}}\par ");
            }
        }

        /// <summary>
        /// Called before a <see cref="Header"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="header">The <see cref="Header"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="header"/> is <see langword="null"/>.</exception>
        /// <exception cref="ObjectStructureException">the <paramref name="header"/> reference is missing
        /// its ancestral <see cref="Topic"/> reference</exception>
        public override void PreRender(Header header)
        {
            if (header == null)
            {
                throw new ArgumentNullException("header");
            }

            switch (header.ParentTopic.IndexDepth + 1)
            {
                case 1:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs28 ");
                    break;
                case 2:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs22 ");
                    break;
                case 3:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs20 ");
                    break;
                case 4:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs18 ");
                    break;
                default:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs16 ");
                    break;
            }
            RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(header.Text));
            RenderState.CurrentDocumentWriter.WriteLine(@"\b0\fs16\par \par ");
        }

        /// <summary>
        /// Called before a <see cref="Topic"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="topicObject">The <see cref="Topic"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="topicObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(Topic topicObject)
        {
            if (topicObject == null)
            {
                throw new ArgumentNullException("topicObject");
            }
            var topicPageIndex = topicObject.IndexString.Replace(".", "_");
            RenderState.CurrentDocumentWriter.Write(@"{\*\bkmkstart _" + topicPageIndex + @"}{\*\bkmkend _" + topicPageIndex + @"}");
            WriteTopicImage(topicObject, topicObject.IndexDepth < 3);

            switch (topicObject.IndexDepth)
            {
                case 1:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs28 ");
                    break;
                case 2:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs22 ");
                    break;
                case 3:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs20 ");
                    break;
                case 4:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs18 ");
                    break;
                default:
                    RenderState.CurrentDocumentWriter.Write(@"\b\fs16 ");
                    break;
            }
            if(topicObject.IsOutlined && RenderOptions.EmitOutliningNumbers)
            {
                RenderState.CurrentDocumentWriter.Write(topicObject.IndexString + " " + EscapeInvalidRtfCharacters(topicObject.Title));
            }
            else
            {
                RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(topicObject.Title));
            }
            RenderState.CurrentDocumentWriter.WriteLine(@"\b0\fs16\par \par ");
        }

        /// <summary>
        /// Called before a <see cref="TopicLink"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="topicLinkObject">The <see cref="TopicLink"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="topicLinkObject"/> is <see langword="null"/>.</exception>
        /// <exception cref="ObjectStructureException">the <paramref name="topicLinkObject"/> does not
        /// have an associated <see cref="DocumentObject.PageObject">PageObject</see></exception>
        public override void PreRender(TopicLink topicLinkObject)
        {
            if (topicLinkObject == null)
            {
                throw new ArgumentNullException("topicLinkObject");
            }

            var topic = topicLinkObject.TargetObject;
            if (topic != null)
            {
                if (topic.PageObject != null)
                {
                    var topicPageIndex = topic.IndexString.Replace(".", "_");
                    RenderState.CurrentDocumentWriter.Write(@"{\field {\*\fldinst { HYPERLINK \\l ""_" + topicPageIndex + @""" }}{\fldrslt {\cf4 " + EscapeInvalidRtfCharacters(topicLinkObject.Text) + @"}}}");
                }
                else 
                {
                    RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(topicLinkObject.Text));
                }
            }
            else
            {
                RenderState.CurrentDocumentWriter.Write(EscapeInvalidRtfCharacters(topicLinkObject.Text));
            }
        }

        /// <summary>
        /// Called before a <see cref="DocumentImage"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="imageObject">The <see cref="DocumentImage"/> about to be processed by the converter.</param>
        /// <exception cref="ArgumentNullException"><paramref name="imageObject"/> is <see langword="null"/>.</exception>
        public override void PreRender(DocumentImage imageObject)
        {
            if (imageObject == null)
            {
                throw new ArgumentNullException("imageObject");
            }

            WriteImage(imageObject.Image);
            RenderState.CurrentDocumentWriter.WriteLine(@"\par \par ");
        }

        /// <summary>
        /// Called before a <see cref="CodeSegment"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="codeSegmentObject">The <see cref="CodeSegment"/> to render.</param>
        /// <exception cref="ArgumentNullException">if the <paramref name="codeSegmentObject"/> parameter is null.</exception>
        public override void PreRender(CodeSegment codeSegmentObject)
        {
            if (codeSegmentObject == null)
            {
                throw new ArgumentNullException("codeSegmentObject");
            }

            RenderState.CurrentDocumentWriter.Write(@"\f1 ");

            foreach (var runSegment in codeSegmentObject.TextSpans)
            {
                switch (runSegment.Style)
                {
                    case HighlightingStyle.Unknown:
                        RenderState.CurrentDocumentWriter.Write(@"\cf4 ");
                        break;
                    case HighlightingStyle.Keyword:
                        RenderState.CurrentDocumentWriter.Write(@"\cf5 ");
                        break;
                    case HighlightingStyle.Function:
                        RenderState.CurrentDocumentWriter.Write(@"\cf6 ");
                        break;
                    case HighlightingStyle.Operator:
                        RenderState.CurrentDocumentWriter.Write(@"\cf7 ");
                        break;
                    case HighlightingStyle.Comment:
                        RenderState.CurrentDocumentWriter.Write(@"\cf8 ");
                        break;
                    case HighlightingStyle.Identifier:
                        RenderState.CurrentDocumentWriter.Write(@"\cf9 ");
                        break;
                    case HighlightingStyle.String:
                        RenderState.CurrentDocumentWriter.Write(@"\cf10 ");
                        break;
                    case HighlightingStyle.Number:
                        RenderState.CurrentDocumentWriter.Write(@"\cf11 ");
                        break;
                    default:
                        break;
                }

                RenderState.CurrentDocumentWriter.Write(
                        EscapeInvalidRtfCharacters(runSegment.Text)
                        .Replace("\r", String.Empty)
                        .Replace("\n", @"\par" + "\n"));

            }

            RenderState.CurrentDocumentWriter.Write(@"\f0 \cf1 ");
        }

        /// <summary>
        /// Called before a <see cref="Placeholder"/> and its contents are processed by the renderer.
        /// </summary>
        /// <param name="placeholder">The <see cref="Placeholder"/> about to be processed by the converter.</param>
        public override void PreRender(Placeholder placeholder)
        {
        }

        /// <summary>
        /// Creates a new instance for the render state.
        /// </summary>
        /// <param name="document">The document to render to RTF.</param>
        /// <returns>The new instance of the render state.</returns>
        protected override RtfRenderState CreateNewRenderState(Document document)
        {
            return new RtfRenderState(document);
        }

        /// <summary>
        /// Iterates through a series of properties on the provided <see cref="Topic"/>
        /// and determines what its most appropriate image is, then emits that image
        /// with the <see cref="Renderer{TRenderOptions,TRenderState}.RenderOptions"/> it has
        /// with the setting which size it should use.
        /// </summary>
        /// <param name="topic">The topic to use for determining which image should be used.</param>
        /// <param name="isLarge"><see langword="true"/> if the image should be cropped/scaled to the large size; otherwise, <see langword="false"/>.</param>
        private void WriteTopicImage(Topic topic, bool isLarge)
        {
            if (topic.TopicImage != null)
            {
                WriteImage(isLarge ? topic.TopicImage.LargeImage : topic.TopicImage.SmallImage);
            }
            else if (topic.TopicList != null && topic.TopicList.Count > 0)
            {
                WriteImage(isLarge ? BookTopicImage.LargeImage : BookTopicImage.SmallImage);
            }
            else
            {
                WriteImage(isLarge ? PageTopicImage.LargeImage : PageTopicImage.SmallImage);
            }

            RenderState.CurrentDocumentWriter.Write(" ");
        }

        #endregion

        #region Rtf Utility Methods

        /// <summary>
        /// Returns a hexadecimal character for the passed nibble.
        /// </summary>
        /// <param name="i">The 4-bit nibble to convert into a hexidecimal character.</param>
        /// <returns>A hexidecimal character representing the value given by the nibble.</returns>
        private static char GetHexValue(int i)
        {
            if (i >= 10)
            {
                return (char)(i + 0x37);
            }

            return (char)(i + 0x30);
        }

        /// <summary>
        /// Create a hexadecimal string representation of a passed list of <see cref="Byte">bytes</see>.
        /// </summary>
        /// <param name="bytes"><see cref="IList{Byte}">List</see> of bytes to convert</param>
        /// <returns>Hexadecimal well-formed string representation of a list of bytes</returns>
        private static string ToHexString(IList<byte> bytes)
        {
            int byteCount = bytes.Count;
            char[] chars = new char[byteCount * 2];
            int i = 0;
            for (int index = 0; index < byteCount; index++)
            {
                byte current = bytes[index];
                chars[i] = GetHexValue(current / 0x10);
                chars[i + 1] = GetHexValue(current % 0x10);
                i += 2;
            }

            return new string(chars, 0, chars.Length);
        }

        /// <summary>
        /// Processes a string and makes sure that it is a valid RTF string, escaping characters
        /// or removing them if necessary.
        /// </summary>
        /// <param name="str">The original string to sanitize.</param>
        /// <returns>The resulting sanitized string.</returns>
        /// <autogeneratedoc />
        private static string EscapeInvalidRtfCharacters(string str)
        {
            if (String.IsNullOrEmpty(str))
            {
                return String.Empty;
            }

            var result = new StringBuilder();

            foreach (var ch in str)
            {
                if (ch <= 0x1f)
                {
                    result.Append(InvalidRtfChars[ch] ? ' ' : ch);
                }
                else if (ch > 127)
                {
                    result.Append(String.Format(CultureInfo.InvariantCulture, @"\u{0}?", (short) ch));
                }
                else
                {
                    // special escapes
                    switch (ch)
                    {
                        case '{':
                            result.Append(@"\{");
                            break;
                        case '}':
                            result.Append(@"\}");
                            break;
                        case '\\':
                            result.Append(@"\\");
                            break;
                        default:
                            result.Append(ch);
                            break;
                    }
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Writes an image to the render output.
        /// </summary>
        /// <param name="image">The image to write.</param>
        private void WriteImage(Image image)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                string data = ToHexString(stream.ToArray());

                long width = image.Width * 10;
                long height = image.Height * 10;
                if (width > 9000)
                {
                    double factor = width / (double)9000;
                    width = (long)(width / factor);
                    height = (long)(height / factor);
                }

                RenderState.CurrentDocumentWriter.WriteLine(
                    @"{\pict\pngblip" +
                    @"\picw" + image.Width.ToString(CultureInfo.InvariantCulture) +
                    @"\pich" + image.Height.ToString(CultureInfo.InvariantCulture) +
                    @"\picwgoal" + width.ToString(CultureInfo.InvariantCulture) +
                    @"\pichgoal" + height.ToString(CultureInfo.InvariantCulture) +
                    @"\bin " + data + "}");
            }
        }
        #endregion
    }
}
