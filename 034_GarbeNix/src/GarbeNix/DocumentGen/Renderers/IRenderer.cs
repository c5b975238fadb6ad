using System;

namespace GarbeNix.DocumentGen.Renderers
{
	/// <summary>
	/// Interface that defines how a renderer should transform the objects from a
	/// <see cref="T:GarbeNix.DocumentGen.TopicCollection"/> into a specific output format.
	/// </summary>
	public interface IRenderer : IDisposable
	{
        /// <summary>
        /// This reports whether the whole render operation finished without failing. Callers should
        /// read it only after EndDocument or CompleteMulticastRender has run.
        /// </summary>
        bool CompletedSuccessfully { get; }

		/// <summary>
		/// Gets a value indicating whether the renderer has a Finalization stage that requires to write the object once
		/// all the objects have been processed.
		/// </summary>
		/// <remarks>
		/// Returns false always except for Chm Rendering.
		/// </remarks>
		bool HasFinalizationStage { get; }

		/// <summary>
		/// Gets the human-readable type name of the renderer.
		/// </summary>
		string RendererTypeName { get; }

		/// <summary>
		/// Performs any initialization tasks (such as inserting header information) that should occur before the document
		/// pages are rendered.
		/// </summary>
		void BeginDocument();

		/// <summary>
		/// Performs any necessary actions to complete a multicast render operation.
		/// </summary>
		/// <remarks>
		/// This action is to produce a valid document a <see cref="Topic"/> was rendered using
		/// <see cref="RenderMulticastTopic"/>.
		/// </remarks>
		void CompleteMulticastRender();

		/// <summary>
		/// Performs any cleanup tasks (such as inserting footer information) that should occur after all document pages are
		/// rendered.
		/// </summary>
		void EndDocument();

		/// <summary>
		/// Performs any neccessary actions after rendering the <see cref="DocumentPage"/>.
		/// </summary>
		/// <param name="documentPageObject">
		/// The <see cref="T:GarbeNix.DocumentGen.DocumentPage"/> that was rendered.
		/// </param>
		void PostRender(DocumentPage documentPageObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="List"/>.
		/// </summary>
		/// <param name="listObject">
		/// The <see cref="T:GarbeNix.DocumentGen.List"/> that was rendered.
		/// </param>
		void PostRender(List listObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="ListItem"/>.
		/// </summary>
		/// <param name="listItemObject">
		/// The <see cref="T:GarbeNix.DocumentGen.ListItem"/> that was rendered.
		/// </param>
		void PostRender(ListItem listItemObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="Paragraph"/>.
		/// </summary>
		/// <param name="paragraphObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Paragraph"/> that was rendered.
		/// </param>
		void PostRender(Paragraph paragraphObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="Table"/>.
		/// </summary>
		/// <param name="tableObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Table"/> that was rendered.
		/// </param>
		void PostRender(Table tableObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="TableRow"/>.
		/// </summary>
		/// <param name="tableRowObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableRow"/> that was rendered.
		/// </param>
		void PostRender(TableRow tableRowObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="TableHeaderCell"/>.
		/// </summary>
		/// <param name="tableHeaderCellObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableHeaderCell"/> that was rendered.
		/// </param>
		void PostRender(TableHeaderCell tableHeaderCellObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="TableDataCell"/>.
		/// </summary>
		/// <param name="tableDataCellObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableDataCell"/> that was rendered.
		/// </param>
		void PostRender(TableDataCell tableDataCellObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="TableOfContents"/>.
		/// </summary>
		/// <param name="tableOfContentsObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableOfContents"/> that was rendered.
		/// </param>
		void PostRender(TableOfContents tableOfContentsObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="Topic"/>.
		/// </summary>
		/// <param name="topicObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Topic"/> that was rendered.
		/// </param>
		void PostRender(Topic topicObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="TopicLink"/>.
		/// </summary>
		/// <param name="topicLinkObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TopicLink"/> that was rendered.
		/// </param>
		void PostRender(TopicLink topicLinkObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="CodeSegment"/>.
		/// </summary>
		/// <param name="codeSegmentObject">
		/// The <see cref="T:GarbeNix.DocumentGen.CodeSegment"/> that was rendered.
		/// </param>
		void PostRender(CodeSegment codeSegmentObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="Header"/>.
		/// </summary>
		/// <param name="header">
		/// The <see cref="T:GarbeNix.DocumentGen.Header"/> that was rendered.
		/// </param>
		void PostRender(Header header);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="DocumentImage"/>.
		/// </summary>
		/// <param name="imageObject">
		/// The <see cref="T:GarbeNix.DocumentGen.DocumentImage"/> that was rendered.
		/// </param>
		void PostRender(DocumentImage imageObject);

		/// <summary>
		/// Performs any necessary actions after rendering the <see cref="Placeholder"/>.
		/// </summary>
		/// <param name="placeholder">
		/// The <see cref="T:GarbeNix.DocumentGen.Placeholder"/> that was rendered.
		/// </param>
		void PostRender(Placeholder placeholder);

		/// <summary>
		/// Performs any actions needed before starting to render the <see cref="Topic"/>s provided in
		/// <see cref="RenderMulticastTopic"/>.
		/// </summary>
		/// <param name="rootDocument">
		/// The TopicCollection that will be rendered.
		/// </param>
		/// <remarks>
		/// Because the renderer takes a TopicCollection on instantiation, RenderPreview takes in the instantiated TopicCollection
		/// in order to render the Topics.
		/// </remarks>
		void PrepareMulticastRender(Document rootDocument);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="DocumentPage"/>.
		/// </summary>
		/// <param name="documentPageObject">
		/// The <see cref="T:GarbeNix.DocumentGen.DocumentPage"/> that will be rendered.
		/// </param>
		void PreRender(DocumentPage documentPageObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="List"/>.
		/// </summary>
		/// <param name="listObject">
		/// The <see cref="T:GarbeNix.DocumentGen.List"/> that will be rendered.
		/// </param>
		void PreRender(List listObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="ListItem"/>.
		/// </summary>
		/// <param name="listItemObject">
		/// The <see cref="T:GarbeNix.DocumentGen.ListItem"/> that will be rendered.
		/// </param>
		void PreRender(ListItem listItemObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="Paragraph"/>.
		/// </summary>
		/// <param name="paragraphObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Paragraph"/> that will be rendered.
		/// </param>
		void PreRender(Paragraph paragraphObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="Table"/>.
		/// </summary>
		/// <param name="tableObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Table"/> that will be rendered.
		/// </param>
		void PreRender(Table tableObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="TableRow"/>.
		/// </summary>
		/// <param name="tableRowObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableRow"/> that will be rendered.
		/// </param>
		void PreRender(TableRow tableRowObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="TableHeaderCell"/>.
		/// </summary>
		/// <param name="tableHeaderCellObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableHeaderCell"/> that will be rendered.
		/// </param>
		void PreRender(TableHeaderCell tableHeaderCellObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="TableDataCell"/>.
		/// </summary>
		/// <param name="tableDataCellObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableDataCell"/> that will be rendered.
		/// </param>
		void PreRender(TableDataCell tableDataCellObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="TableOfContents"/>.
		/// </summary>
		/// <param name="tableOfContentsObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TableOfContents"/> that will be rendered.
		/// </param>
		void PreRender(TableOfContents tableOfContentsObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="Topic"/>.
		/// </summary>
		/// <param name="topicObject">
		/// The <see cref="T:GarbeNix.DocumentGen.Topic"/> that will be rendered.
		/// </param>
		void PreRender(Topic topicObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="TopicLink"/>.
		/// </summary>
		/// <param name="topicLinkObject">
		/// The <see cref="T:GarbeNix.DocumentGen.TopicLink"/> that will be rendered.
		/// </param>
		void PreRender(TopicLink topicLinkObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="CodeSegment"/>.
		/// </summary>
		/// <param name="codeSegmentObject">
		/// The <see cref="T:GarbeNix.DocumentGen.CodeSegment"/> that will be rendered.
		/// </param>
		void PreRender(CodeSegment codeSegmentObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="Header"/>.
		/// </summary>
		/// <param name="header">
		/// The <see cref="T:GarbeNix.DocumentGen.Header"/> that will be rendered.
		/// </param>
		void PreRender(Header header);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="DocumentImage"/>.
		/// </summary>
		/// <param name="imageObject">
		/// The <see cref="T:GarbeNix.DocumentGen.DocumentImage"/> that will be rendered.
		/// </param>
		void PreRender(DocumentImage imageObject);

		/// <summary>
		/// Performs any necessary actions before rendering the <see cref="Placeholder"/>.
		/// </summary>
		/// <param name="placeholder">
		/// The <see cref="T:GarbeNix.DocumentGen.Placeholder"/> that will be rendered.
		/// </param>
		void PreRender(Placeholder placeholder);

		/// <summary>
		/// Renders the specified <paramref name="rootDocument"/> and all its child objects.
		/// </summary>
		/// <param name="rootDocument">
		/// The document whose collection of children to render.
		/// </param>
		void Render(Document rootDocument);

		/// <summary>
		/// Renders the specified <paramref name="topic"/>.
		/// </summary>
		/// <param name="topic">
		/// The topic to render.
		/// </param>
		void RenderMulticastTopic(Topic topic);
	}
}
