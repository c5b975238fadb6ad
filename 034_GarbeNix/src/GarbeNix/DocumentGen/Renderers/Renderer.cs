namespace GarbeNix.DocumentGen.Renderers
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using App.Support;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.SoftSecure.Client;

    /// <summary>
    /// Represents a base implementation of a document Renderer.
    /// </summary>
    public abstract class Renderer : IRenderer, IDisposable
    {
        /// <summary>
        /// Backing field for CompletedSuccessfully; the setter also pushes each value to
        /// AssociatedOutput, so write through the property, not this field, or the output's flag
        /// goes stale.
        /// </summary>
        private bool _completedSuccessfully;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="Renderer"/> class.
        /// </summary>
        protected Renderer()
        {
            // Default page and book images are built from the 32- and 16-pixel resources before
            // the license check, so they exist even when the check throws and the instance is
            // abandoned.
            this.PageTopicImage = new TopicImage(ImageResources.Text32, ImageResources.Text16, "DefaultPageTopicImage");
            this.BookTopicImage = new TopicImage(ImageResources.Book32, ImageResources.Book16, "DefaultBookTopicImage");

            // Runs in every renderer constructor, so no renderer can be built unless the check
            // passes; any exception it throws escapes from the derived constructor too.
            ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true);
        }

        /// <summary>
        /// Gets or sets the associated output, if any.
        /// </summary>
        /// <value>The associated output.</value>
        public DocumentationOutput AssociatedOutput { get; set; }

        /// <summary>
        /// Gets a value indicating whether the renderer completed successfully.
        /// </summary>
        /// <value>
        /// <c>true</c> if the renderer completed successfully; otherwise, <c>false</c>.
        /// </value>
        public bool CompletedSuccessfully
        {
            get
            {
                return this._completedSuccessfully;
            }

            // Only derived renderers may set the result, and every set is mirrored to the
            // associated output when one is attached.
            protected set
            {
                this._completedSuccessfully = value;

                // With no associated output the value is kept only here.
                if (this.AssociatedOutput != null)
                {
                    this.AssociatedOutput.CompletedSuccessfully = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the default image to emit for books.
        /// </summary>
        /// <value>The book topic image.</value>
        protected TopicImage BookTopicImage { get; private set; }

        /// <summary>
        /// Gets or sets the default image to emit for pages.
        /// </summary>
        /// <value>The page topic image.</value>
        protected TopicImage PageTopicImage { get; private set; }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            // Standard dispose pattern: release managed resources now, then skip the finalizer,
            // because the work it would do has already been done.
            this.Dispose(true);

            // Without this the finalizer would call Dispose(false) a second time after explicit
            // disposal.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Prepares a Renderer to render one or more documents where the output is treated as a collective entity.
        /// </summary>
        /// <param name="rootDocument">The root document to render.</param>
        public abstract void PrepareMulticastRender(Document rootDocument);

        /// <summary>
        /// Renders the specified topic within a prior multicast rendering session.
        /// </summary>
        /// <param name="topic">The topic.</param>
        public abstract void RenderMulticastTopic(Topic topic);

        /// <summary>
        /// Completes a multicast render, ensuring any output is finalized and cleanup operations are performed.
        /// </summary>
        public abstract void CompleteMulticastRender();

        /// <summary>
        /// Renders the specified document.
        /// </summary>
        /// <param name="rootDocument">The root document, which may include a hierarchy of subordinate documents.  All unique presets are rendered,
        /// and all relevant features are displayed.</param>
        public abstract void Render(Document rootDocument);

        /// <summary>
        /// Gets a value indicating whether this instance has finalization stage.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance has finalization stage; otherwise, <c>false</c>.
        /// </value>
        public abstract bool HasFinalizationStage { get; }

        /// <summary>
        /// Gets the name of the renderer type handler.
        /// </summary>
        /// <value>The name of the renderer type handler.</value>
        public abstract string RendererTypeName { get; }

        /// <summary>
        /// Performs the pre-document render code.
        /// </summary>
        public abstract void BeginDocument();

        /// <summary>
        /// Performs the post-document render code.
        /// </summary>
        public abstract void EndDocument();

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a document page.
        /// </summary>
        /// <param name="documentPageObject">The document page object.</param>
        public abstract void PreRender(DocumentPage documentPageObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a list.
        /// </summary>
        /// <param name="listObject">The list object.</param>
        public abstract void PreRender(List listObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a list item.
        /// </summary>
        /// <param name="listItemObject">The list item object.</param>
        public abstract void PreRender(ListItem listItemObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a paragraph.
        /// </summary>
        /// <param name="paragraphObject">The paragraph object.</param>
        public abstract void PreRender(Paragraph paragraphObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a table.
        /// </summary>
        /// <param name="tableObject">The table object.</param>
        public abstract void PreRender(Table tableObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a table row.
        /// </summary>
        /// <param name="tableRowObject">The table row object.</param>
        public abstract void PreRender(TableRow tableRowObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a table header cell.
        /// </summary>
        /// <param name="tableHeaderCellObject">The table header cell object.</param>
        public abstract void PreRender(TableHeaderCell tableHeaderCellObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a table data cell.
        /// </summary>
        /// <param name="tableDataCellObject">The table data cell object.</param>
        public abstract void PreRender(TableDataCell tableDataCellObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a table of contents.
        /// </summary>
        /// <param name="tableOfContentsObject">The table of contents object.</param>
        public abstract void PreRender(TableOfContents tableOfContentsObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a header.
        /// </summary>
        /// <param name="header">The header object.</param>
        public abstract void PreRender(Header header);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a topic.
        /// </summary>
        /// <param name="topicObject">The topic object.</param>
        public abstract void PreRender(Topic topicObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a hypertext link.
        /// </summary>
        /// <param name="topicLinkObject">The topic link object.</param>
        public abstract void PreRender(TopicLink topicLinkObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering an image.
        /// </summary>
        /// <param name="imageObject">The image object.</param>
        public abstract void PreRender(DocumentImage imageObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a code segment.
        /// </summary>
        /// <param name="codeSegmentObject">The code segment object.</param>
        public abstract void PreRender(CodeSegment codeSegmentObject);

        /// <summary>
        /// Performs renderer-specific tasks prior to rendering a placeholder.
        /// </summary>
        /// <param name="placeholder">The placeholder.</param>
        public abstract void PreRender(Placeholder placeholder);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a document page.
        /// </summary>
        /// <param name="documentPageObject">The document page object.</param>
        public abstract void PostRender(DocumentPage documentPageObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a list.
        /// </summary>
        /// <param name="listObject">The list object.</param>
        public abstract void PostRender(List listObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a list item.
        /// </summary>
        /// <param name="listItemObject">The list item object.</param>
        public abstract void PostRender(ListItem listItemObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a paragraph.
        /// </summary>
        /// <param name="paragraphObject">The paragraph object.</param>
        public abstract void PostRender(Paragraph paragraphObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a table.
        /// </summary>
        /// <param name="tableObject">The table object.</param>
        public abstract void PostRender(Table tableObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a table row.
        /// </summary>
        /// <param name="tableRowObject">The table row object.</param>
        public abstract void PostRender(TableRow tableRowObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a table header cell.
        /// </summary>
        /// <param name="tableHeaderCellObject">The table header cell object.</param>
        public abstract void PostRender(TableHeaderCell tableHeaderCellObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a table data cell.
        /// </summary>
        /// <param name="tableDataCellObject">The table data cell object.</param>
        public abstract void PostRender(TableDataCell tableDataCellObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a table of contents.
        /// </summary>
        /// <param name="tableOfContentsObject">The table of contents object.</param>
        public abstract void PostRender(TableOfContents tableOfContentsObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a header.
        /// </summary>
        /// <param name="header">The header object.</param>
        public abstract void PostRender(Header header);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a topic.
        /// </summary>
        /// <param name="topicObject">The topic object.</param>
        public abstract void PostRender(Topic topicObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a hypertext link.
        /// </summary>
        /// <param name="topicLinkObject">The topic link object.</param>
        public abstract void PostRender(TopicLink topicLinkObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering an image.
        /// </summary>
        /// <param name="imageObject">The image object.</param>
        public abstract void PostRender(DocumentImage imageObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a code segment.
        /// </summary>
        /// <param name="codeSegmentObject">The code segment object.</param>
        public abstract void PostRender(CodeSegment codeSegmentObject);

        /// <summary>
        /// Performs renderer-specific tasks after rendering a placeholder.
        /// </summary>
        /// <param name="placeholder">The placeholder.</param>
        public abstract void PostRender(Placeholder placeholder);

        /// <summary>
        /// Performs renderer-specific tasks when disposing a renderer object.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Finalizes an instance of the Renderer.Renderer class.
        /// </summary>
        ~Renderer()
        {
            // Finalizer path passes false, so overrides must not touch other managed objects such
            // as the render state here.
            this.Dispose(false);
        }
    }

    /// <summary>
    /// Represents a base implementation of a document rendering engine.
    /// </summary>
    /// <typeparam name="TOptions">The type of options to configure the renderer behavior.</typeparam>
    /// <typeparam name="TState">The type of state to manage the renderer as it renders a document for all clients.</typeparam>
    [SuppressMessage(
        "StyleCop.CSharp.MaintainabilityRules",
        "SA1402:FileMayOnlyContainASingleClass",
        Justification = "The two classes share the same name in a generic and non-generic variant.")
    ]
    public abstract class Renderer<TOptions, TState> : Renderer
        where TOptions : class 
        where TState : RenderState
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Renderer&lt;TOptions, TState&gt;"/> class.
        /// </summary>
        /// <param name="options">The options.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="options"/> parameter is <c>null</c>.</exception>
        protected Renderer(TOptions options)
        {
            // Checked here, not in the base class, because only the generic variant holds typed
            // options; a null would otherwise surface later as a NullReferenceException during
            // rendering.
            if (options == null)
            {
                throw new ArgumentNullException("options", "Options must be a valid RenderOptions class instance.");
            }

            // Set to options
            this.RenderOptions = options;
        }

        /// <summary>
        /// Gets the render options.
        /// </summary>
        /// <value>The render options.</value>
        protected TOptions RenderOptions { get; private set; }

        /// <summary>
        /// Gets the render state.
        /// </summary>
        /// <value>The render state.</value>
        protected TState RenderState { get; private set; }

        /// <summary>
        /// Completes a multicast render, ensuring any output is finalized and cleanup operations are performed.
        /// </summary>
        public sealed override void CompleteMulticastRender()
        {
            // EndDocument must run before the state is disposed, because a renderer's closing
            // output may still need the state, such as an open writer.
            this.EndDocument();
            // The state is disposed here, and again by Dispose(bool) if the renderer is disposed
            // later; RenderState implementations must therefore tolerate a second Dispose.
            this.RenderState.Dispose();
        }

        /// <summary>
        /// Prepares the specified document object for bulk-rendering.
        /// </summary>
        /// <param name="rootDocument">The document object to render.</param>
        public sealed override void PrepareMulticastRender(Document rootDocument)
        {
            // Multicast preparation does not repaginate; the caller must have paginated the
            // document first, as StreamRenderer does, before topics arrive through
            // RenderMulticastTopic.
            if (rootDocument == null)
            {
                throw new ArgumentNullException("rootDocument");
            }

            // Create a render state object
            this.RenderState = this.CreateNewRenderState(rootDocument);

            // Signal the initialization of a rendering pass
            this.InitializeRender();

            // Start the document
            this.BeginDocument();
        }

        /// <summary>
        /// Renders the specified document.
        /// </summary>
        /// <param name="rootDocument">The root document, which may include a hierarchy of subordinate documents.  All unique presets are rendered,
        /// and all relevant features are displayed.</param>
        public sealed override void Render(Document rootDocument)
        {
            // Single-pass render: it creates the state, initializes, paginates and renders every
            // page, then closes and disposes the state on its own.
            if (rootDocument == null)
            {
                throw new ArgumentNullException("rootDocument");
            }

            // Create a render state object
            this.RenderState = this.CreateNewRenderState(rootDocument);

            // Signal the initialization of a rendering pass
            this.InitializeRender();

            // Ensure the document has been paginated
            rootDocument.Repaginate();

            // Start the document
            this.BeginDocument();

            // Process all pages in the document sequentially, rendering each one as it is visited
            foreach (var page in rootDocument.Pages)
            {
                // Page hooks wrap the topic walk, so a renderer sees PreRender(page), every topic
                // of that page, then PostRender(page).
                this.PreRender(page);

                // Only the topics assigned to the page are rendered here; nested topics are
                // rendered as part of their own page list, not as children.
                page.Topics.Each(this.RenderDocumentObject);

                this.PostRender(page);
            }

            // End the document
            this.EndDocument();

            // Clean up
            this.RenderState.Dispose();
        }

        /// <summary>
        /// Renders the specified topic within a prior multicast rendering session.
        /// </summary>
        /// <param name="topic">The topic.</param>
        public sealed override void RenderMulticastTopic(Topic topic)
        {
            // Requires PrepareMulticastRender to have run first; otherwise RenderState is null and
            // the walk fails.
            this.RenderDocumentObject(topic);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // The base implementation is empty, so the order here only matters for subclasses that
            // insert their own work.
            base.Dispose(disposing);

            // RenderState is null when no render was ever started, so disposing an unused renderer
            // must not dereference it.
            if (disposing && this.RenderState != null)
            {
                this.RenderState.Dispose();
            }
        }

        /// <summary>Creates a new, rendering engine-specific value for the <see cref="RenderState"/> property.</summary>
        /// <param name="document">The root document.</param>
        /// <returns>A <typeparamref name="TState"/> instance which is appropriate for the specific rendering engine.</returns>
        protected abstract TState CreateNewRenderState(Document document);

        /// <summary>
        /// Signals a renderer implementation that it is about to begin a rendering pass.
        /// </summary>
        /// <remarks>
        /// Override this method to initialize any state that needs to be set before document rendering begins.
        /// </remarks>
        protected virtual void InitializeRender()
        {
        }
        
        /// <summary>
        /// Depth-first walk: PreRender on the object, then its non-topic children recursively, then
        /// PostRender, so each object's output wraps that of its children.
        /// </summary>
        private void RenderDocumentObject(DocumentObject documentObject)
        {
            documentObject.PreRender(this, this.RenderState);
            // Child topics are skipped because PageAssigner places every topic, nested or not, on
            // a page list of its own; rendering them here too would emit them twice.
            documentObject.Where(x => x.ObjectType != DocumentObjectType.Topic).Each(this.RenderDocumentObject);
            documentObject.PostRender(this, this.RenderState);
        }
    }
}
