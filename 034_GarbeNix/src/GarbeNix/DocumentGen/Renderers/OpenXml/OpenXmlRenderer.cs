using System;
using System.Drawing;
using System.Linq;
using App.Support;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;

namespace GarbeNix.DocumentGen.Renderers.OpenXml
{
   /// <summary>
   /// A documnet renderer that emits a compiled document into the Office OpenXML format.
   /// </summary>
	[System.ComponentModel.Localizable(false)]
   public class OpenXmlRenderer : Renderer<OpenXmlRenderOptions, OpenXmlRenderState>
   {
      #region · Construction ·

      /// <summary>
      /// Instantiate a new instance of the OpenXmlRenderer class.
      /// </summary>
      /// <param name="options">Collection of options used for rendering the document.</param>
      public OpenXmlRenderer(OpenXmlRenderOptions options)
         : base(options) {}

      #endregion

      #region · Overridden Methods / Properties ·

      /// <summary>
      /// Called after the last document object has been rendered.  The prescribed behavior of this method
      /// is to place the library into a state where no further rendering occurs.  Subsequent calls to process
      /// a document before the library's state has been reset will result in non-standard behavior.
      /// </summary>
      public override void EndDocument()
      {
         // Finalization runs separately, because HasFinalizationStage returns true; this only
         // marks that rendering reached the end.
         CompletedSuccessfully = true;
      }

      /// <summary>
      /// Returns whether or not the renderer has a finalization stage that needs to run upon rendering completion.
      /// </summary>
      public override bool HasFinalizationStage
      {
         get { return true; }
      }

      /// <summary>
      /// Returns a descriptive name for the renderer.
      /// </summary>
      public override string RendererTypeName
      {
			get { return ImageResources.OpenXmlRenderer_Word_OpenXML; }
      }

      /// <summary>
      /// Called to initialize the rendered document.  The prescribed behavior of this method
      /// is to place the library into a state where subsequent calls to the Render method will
      /// build the output document.
      /// </summary>
      public override void BeginDocument()
      {
         RenderState.CreateDocument(RenderOptions.FileName);
      }

      /// <summary>
      /// Called after a document page has been rendered.
      /// </summary>
      /// <param name="documentPageObject">The documentation object after it has been rendered.</param>
      public override void PostRender(DocumentPage documentPageObject)
      {}

      /// <summary>
      /// Called after a list object (and all sub-entities) has been rendered.
      /// </summary>
      /// <param name="listObject">The list object after it has been rendered.</param>
      public override void PostRender(List listObject)
      {
         RenderState.CurrentListLevel--;
      }

      /// <summary>
      /// Called after a list item object (and all sub-entities) has been rendered.
      /// </summary>
      /// <param name="listItemObject">The list item object after it has been rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="listItemObject"/> is null.</exception>
      public override void PostRender(ListItem listItemObject)
      {
         // A list item that contains a nested list has already had its item parent removed by
         // PreRender(List) for that nested list, so removing it again here would pop an unrelated
         // ancestor. Only items without child lists pop their own parent.
         if(listItemObject.All(x => (x.ObjectType != DocumentObjectType.List)))
         {
            RenderState.RemoveParent();
         }
      }

      /// <summary>
      /// Called after a paragraph has been rendered.
      /// </summary>
      /// <param name="paragraphObject">The paragraph object after it has been rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="paragraphObject"/> is null.</exception>
      public override void PostRender(Paragraph paragraphObject)
      {
			if(paragraphObject == null)
         {
            throw new ArgumentNullException("paragraphObject");
         }
			var parentType = paragraphObject.ParentObject.ObjectType;
         // This condition must match the one in PreRender(Paragraph) exactly. A bare segment
         // inside a paragraph or list item writes into the existing parent and pushed nothing, so
         // it must pop nothing; any mismatch unbalances the parent stack.
         if(!paragraphObject.IsBareSegment || ((parentType != DocumentObjectType.Paragraph) && (parentType != DocumentObjectType.ListItem)))
         {
            RenderState.RemoveParent();
         }
      }

      /// <summary>
      /// Called after a table item (and all sub-entities) has been rendered.
      /// </summary>
      /// <param name="tableObject">The table object after it has been rendered.</param>
      public override void PostRender(Table tableObject)
		{
		      RenderState.RemoveParent();
		}

      /// <summary>
      /// Called after a table row (and any sub-entities) has been rendered.
      /// </summary>
      /// <param name="tableRowObject">The table row object after it has been rendered.</param>
      public override void PostRender(TableRow tableRowObject)
		{
		      RenderState.RemoveParent();
		}

      /// <summary>
      /// Called after a table header cell (and any sub-entities) has been rendered.
      /// </summary>
      /// <param name="tableHeaderCellObject">The table header cell object after it has been rendered.</param>
      public override void PostRender(TableHeaderCell tableHeaderCellObject)
      {
         PostRenderCell();
      }

      /// <summary>
      /// Called after a table data cell (and any sub-entities) has been rendered.
      /// </summary>
      /// <param name="tableDataCellObject">The table data cell object after it has been rendered.</param>
      public override void PostRender(TableDataCell tableDataCellObject)
      {
         PostRenderCell();
      }

      /// <summary>
      /// Called after a table of contents object (and any sub-entities) has been rendered.
      /// </summary>
      /// <param name="tableOfContentsObject">The table of contents object after it has been rendered.</param>
      public override void PostRender(TableOfContents tableOfContentsObject)
		{}

      /// <summary>
      /// Called after a header object has been rendered.
      /// </summary>
      /// <param name="header">The header object after it has been rendered.</param>
      public override void PostRender(Header header)
		{}

      /// <summary>
      /// Called after a topic object has been rendered.
      /// </summary>
      /// <param name="topicObject">The topic object after it has been rendered.</param>
      public override void PostRender(Topic topicObject)
		{}

      /// <summary>
      /// Called after a topic link object has been rendered.
      /// </summary>
      /// <param name="topicLinkObject">The topic link object after it has been rendered.</param>
      public override void PostRender(TopicLink topicLinkObject)
		{}

      /// <summary>
      /// Called after an image entity has been rendered.
      /// </summary>
      /// <param name="imageObject">The document image entity after it has been rendered.</param>
      public override void PostRender(DocumentImage imageObject)
		{}

      /// <summary>
      /// Called after a code segment object has been rendered.
      /// </summary>
      /// <param name="codeSegmentObject">The code segment object after it has been rendered.</param>
      public override void PostRender(CodeSegment codeSegmentObject)
			{}

      /// <summary>
      /// Called after a placeholder object has been rendered.
      /// </summary>
      /// <param name="placeholder">The placeholder object after it has been rendered.</param>
      public override void PostRender(Placeholder placeholder)
		{}

      /// <summary>
      /// Called before a document page object has been rendered.
      /// </summary>
      /// <param name="documentPageObject">The documentation object about to be rendered.</param>
      public override void PreRender(DocumentPage documentPageObject)
      {
         // Every page except the first is preceded by a page break, so the document neither starts
         // with a blank page nor runs two pages together.
         if(RenderState.FirstPageEmitted)
         {
				RenderState.AddPageBreak();
         }
         RenderState.FirstPageEmitted = true;
      }

      /// <summary>
      /// Called before a list object has been rendered.
      /// </summary>
      /// <param name="listObject">The list object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="listObject"/> is null.</exception>
      public override void PreRender(List listObject)
		{
         if(listObject == null)
         {
            throw new ArgumentNullException("listObject");
         }

         // Only the outermost list creates a new list container. A nested list instead closes the
         // list item opened for its parent item, so the nested items are appended at the outer
         // level; CurrentListLevel tracks nesting depth and must be decremented by PostRender for
         // each list.
         if(RenderState.CurrentListLevel == 0)
         {
            RenderState.CreateList(listObject.Style);
         }
         else
         {
            RenderState.RemoveParent();
         }

         RenderState.CurrentListLevel++;
		}

      /// <summary>
      /// Called before a list item object has been rendered.
      /// </summary>
      /// <param name="listItemObject">The list item object about to be rendered.</param>
      public override void PreRender(ListItem listItemObject)
		{
         RenderState.AddParent(RenderState.CreateListItem());
		}

      /// <summary>
      /// Called before a paragraph object has been rendered.
      /// </summary>
      /// <param name="paragraphObject">The paragraph object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="paragraphObject"/> is null.</exception>
      public override void PreRender(Paragraph paragraphObject)
		{
			if(paragraphObject == null)
         {
            throw new ArgumentNullException("paragraphObject");
         }

			var parentType = paragraphObject.ParentObject.ObjectType;
			// A bare segment nested in a paragraph or list item adds its run to the enclosing
			// element instead of opening a new Word paragraph. Every other paragraph pushes a new
			// one, which PostRender(Paragraph) later pops.
			if(!paragraphObject.IsBareSegment || ((parentType != DocumentObjectType.Paragraph) && (parentType != DocumentObjectType.ListItem)))
         {
            RenderState.AddParent(WordDocumentBuilder.CreateEmptyParagraph());
         }

			// An empty or null text adds no run, but any paragraph pushed above still stays on the
			// parent stack until PostRender.
			if(!string.IsNullOrEmpty(paragraphObject.Text))
         {
            RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateRun(paragraphObject.Text));
         }
		}

      /// <summary>
      /// Called before a table object has been rendered.
      /// </summary>
      /// <param name="tableObject">The table object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="tableObject"/> is null.</exception>
      public override void PreRender(Table tableObject)
		{
         RenderState.AddParent(WordDocumentBuilder.CreateTable());

			// The grid width is taken from the first row's cell count, so a table with no rows
			// throws here. Later rows with a different count are not adjusted to the grid.
			var columnCount = tableObject.First().Count;
         RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateTableGrid(columnCount));
		}

      /// <summary>
      /// Called before a table row object has been rendered.
      /// </summary>
      /// <param name="tableRowObject">The table row object about to be rendered.</param>
      public override void PreRender(TableRow tableRowObject)
		{
         RenderState.AddParent(WordDocumentBuilder.CreateTableRow());
		}

      /// <summary>
      /// Called before a table header cell object has been rendered.
      /// </summary>
      /// <param name="tableHeaderCellObject">The table header cell object about to be rendered.</param>
      public override void PreRender(TableHeaderCell tableHeaderCellObject)
      {
         PreRenderCell(tableHeaderCellObject);
      }

      /// <summary>
      /// Called before a table data cell object has been rendered.
      /// </summary>
      /// <param name="tableDataCellObject">The table data cell object about to be rendered.</param>
      public override void PreRender(TableDataCell tableDataCellObject)
      {
         PreRenderCell(tableDataCellObject);
      }

      /// <summary>
      /// Called before a table of contents object has been rendered.
      /// </summary>
      /// <param name="tableOfContentsObject">The table of contents object about to be rendered.</param>
      public override void PreRender(TableOfContents tableOfContentsObject)
		{}

      /// <summary>
      /// Called before a header object has been rendered.
      /// </summary>
      /// <param name="header">The header object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="header"/> is null.</exception>
      public override void PreRender(Header header)
		{
         if(header == null)
         {
            throw new ArgumentNullException("header");
         }

			// Header headings sit two levels below the owning topic's depth, so a header inside a
			// depth-1 topic becomes a level-3 heading and stays beneath that topic's own heading.
			var headingLevel = (header.ParentTopic.IndexDepth + 2);
         RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateHeadingParagraph(header.Text, headingLevel, null));
		}

      /// <summary>
      /// Called before a topic object has been rendered.
      /// </summary>
      /// <param name="topicObject">The topic object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="topicObject"/> is null.</exception>
      public override void PreRender(Topic topicObject)
		{
         if(topicObject == null)
         {
            throw new ArgumentNullException("topicObject");
         }

			// The bookmark name is built from the topic's index string by the same helper used for
			// topic links, so a link resolves only if both sides produce identical names. The
			// start and end share one id, which must be unique within the document.
			var topicId = GetTopicBookmarkId(topicObject);
			var bookmarkId = RenderState.NextBookmarkId();
         RenderState.CurrentParent.AppendChild(new BookmarkStart {Name = topicId, Id = bookmarkId});

			// Topics at depth 0 to 2 get the large icon and deeper topics the small one. When an
			// icon is present, a leading space separates it from the heading text.
			var icon = GetTopicIcon(topicObject, (topicObject.IndexDepth < 3));
			var padding = (icon != null) ? " " : string.Empty;

			// Outline numbers are prefixed only when the topic is outlined and the option is
			// enabled, e.g. index string "2.1" and title "Setup" give "2.1 Setup".
			if(topicObject.IsOutlined && RenderOptions.EmitOutliningNumbers)
         {
            RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateHeadingParagraph(padding + topicObject.IndexString + " " + topicObject.Title, topicObject.IndexDepth, icon));
         }
         else
         {
				RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateHeadingParagraph(padding + topicObject.Title, topicObject.IndexDepth, icon));
         }

         RenderState.CurrentParent.AppendChild(new BookmarkEnd {Id = bookmarkId});
		}

      /// <summary>
      /// Called before a topic link object has been rendered.
      /// </summary>
      /// <param name="topicLinkObject">The topic link object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="topicLinkObject"/> is null.</exception>
      public override void PreRender(TopicLink topicLinkObject) 
		{
         if(topicLinkObject == null)
         {
            throw new ArgumentNullException("topicLinkObject");
         }

         var target = topicLinkObject.TargetObject;
         if(target != null)
         {
				var link = WordDocumentBuilder.CreateHyperlink(topicLinkObject.Text, GetTopicBookmarkId(target));
				var parent = topicLinkObject.ParentObject;
            // A hyperlink must sit inside a Word paragraph, so outside a paragraph it is wrapped
            // in a new one. A link whose target is null becomes plain text in its own paragraph.
            if(parent.ObjectType != DocumentObjectType.Paragraph)
            {
					var paragraph = WordDocumentBuilder.CreateEmptyParagraph();
               paragraph.AppendChild(link);
               RenderState.CurrentParent.AppendChild(paragraph);
            }
            else
				{
               RenderState.CurrentParent.AppendChild(link);
				}
         }
			else
         {
            RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateTextParagraph(topicLinkObject.Text));
			}
		}

      /// <summary>
      /// Called before an image entity object has been rendered.
      /// </summary>
      /// <param name="imageObject">The document image entity about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="imageObject"/> is null.</exception>
      public override void PreRender(DocumentImage imageObject)
		{
			if(imageObject == null)
         {
            throw new ArgumentNullException("imageObject");
         }
         RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateParagraphFromElement(RenderState.CreateImage(imageObject.Image, imageObject.RepeatKey)));
		}

      /// <summary>
      /// Called before a code segment object has been rendered.
      /// </summary>
      /// <param name="codeSegmentObject">The code segment object about to be rendered.</param>
      /// <exception cref="System.ArgumentNullException"><paramref name="codeSegmentObject"/> is null.</exception>
      public override void PreRender(CodeSegment codeSegmentObject)
		{
         if(codeSegmentObject == null)
         {
            throw new ArgumentNullException("codeSegmentObject");
         }

         var paragraph = WordDocumentBuilder.CreateStyledParagraph("PlainText");
         foreach(var textSpan in codeSegmentObject.TextSpans)
         {
            System.Drawing.Color? color = RenderOptions.GetSpanColor(textSpan.Style);
            paragraph.AppendChild(WordDocumentBuilder.CreateColoredRun(textSpan.Text, color));
            // A span containing a newline is followed by an explicit Word line break after its
            // run, so multi-line code keeps its line structure inside the single styled paragraph.
            if(textSpan.Text.Contains("\n"))
            {
               paragraph.AppendChild(WordDocumentBuilder.CreateLineBreak());
            }
         }
         RenderState.CurrentParent.AppendChild(paragraph);
		}

      /// <summary>
      /// Called before a placeholder object has been rendered.
      /// </summary>
      /// <param name="placeholder">The placeholder object about to be rendered.</param>
      public override void PreRender(Placeholder placeholder)
		{}

      /// <summary>
      /// Instantiate a new instance of the RenderState class.
      /// </summary>
      /// <param name="document">Document object being rendered using this class.</param>
      protected override OpenXmlRenderState CreateNewRenderState(Document document)
      {
         return new OpenXmlRenderState(document);
      }

      #endregion

      #region · Private Methods ·

      /// <summary>
      /// Bookmark names are prefixed with a letter so that names built from an index string such as
      /// "1.2" do not start with a digit.
      /// </summary>
      private static string GetTopicBookmarkId(Topic topicObject)
      {
         return "A" + topicObject.IndexString;
      }

      private Drawing GetTopicIcon(Topic topicObject, bool useLargeImage)
      {
         if(!useLargeImage)
         {
            return GetTopicIcon(topicObject, x => x.SmallImage, x => x.SmallRepeatKey);
         }
         return GetTopicIcon(topicObject, x => x.LargeImage, x => x.LargeRepeatKey);
      }

      /// <summary>
      /// An explicit topic image takes precedence. A topic with at least one child topic falls back
      /// to the book image, and every other topic to the page image.
      /// </summary>
      private Drawing GetTopicIcon(Topic topicObject, Func<TopicImage, System.Drawing.Image> getImage, Func<TopicImage, string> getRepeatKey)
      {
         if(topicObject.TopicImage != null)
         {
            return RenderState.CreateImage(getImage(topicObject.TopicImage), getRepeatKey(topicObject.TopicImage));
         }
         if((topicObject.TopicList != null) && (topicObject.TopicList.Count > 0))
         {
            return RenderState.CreateImage(getImage(BookTopicImage), getRepeatKey(BookTopicImage));
         }
         return RenderState.CreateImage(getImage(PageTopicImage), getRepeatKey(PageTopicImage));
      }

      /// <summary>
      /// A Word table cell must contain at least one paragraph, so an empty paragraph is added when
      /// the cell's content produced none, before the cell is popped.
      /// </summary>
      private void PostRenderCell()
      {
         if(!RenderState.CurrentParent.ChildElements.OfType<DocumentFormat.OpenXml.Wordprocessing.Paragraph>().Any())
         {
				RenderState.CurrentParent.AppendChild(WordDocumentBuilder.CreateEmptyParagraph());
         }
         RenderState.RemoveParent();
      }

      /// <summary>
      /// The cell width argument is the number of cells in the parent row.
      /// </summary>
      private void PreRenderCell(DocumentObject tableHeaderCellObject)
      {
         RenderState.AddParent(WordDocumentBuilder.CreateTableCell(tableHeaderCellObject.ParentObject.Count));
      }

      #endregion
   }
}
