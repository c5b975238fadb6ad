namespace GarbeNix.DocumentGen.Renderers
{
    using System;
    using System.Collections.Generic;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Represents operations to render a document to several <see cref="IRenderer"/> instances at once.  
    /// In that way, rendering happens in a single pass.
    /// </summary>
    public class StreamRenderer
    {
        /// <summary>
        /// Gets the associated renderers.
        /// </summary>
        private readonly List<IRenderer> _renderers;

        /// <summary>
        /// The topic rendering event operation.
        /// </summary>
        private readonly Action<Topic> _postRenderTopic;

        /// <summary>
        /// The operation to perform prior to finalization of all renderers.
        /// </summary>
        private readonly Action _preFinalization;

        /// <summary>
        /// The topic rendering event operation.
        /// </summary>
        private readonly Action<Topic> _preRenderTopic;

        /// <summary>
        /// Initializes a new instance of the <see cref="StreamRenderer"/> class.
        /// </summary>
        /// <param name="renderers">The multicast collection of renderers.</param>
        /// <param name="preRenderTopic">The operation to perform before rendering a generic topic object.</param>
        /// <param name="postRenderTopic">The operation to perform after rendering a generic topic object.</param>
        /// <param name="preFinalization">The operation to perform prior to finalization of all renderers.</param>
        public StreamRenderer(
            IEnumerable<IRenderer> renderers, Action<Topic> preRenderTopic, Action<Topic> postRenderTopic, Action preFinalization)
        {
            // The renderers are copied into a list, so later changes to the caller's collection do
            // not affect this renderer.
            this._renderers = new List<IRenderer>(renderers);
            // The three callbacks are stored unchecked; the topic callbacks are invoked directly
            // and must not be null, while the finalization one goes through Raise.
            this._preRenderTopic = preRenderTopic;
            this._postRenderTopic = postRenderTopic;
            this._preFinalization = preFinalization;
        }

        /// <summary>
        /// Renders the specified document as a single pass to the associated renderers.
        /// </summary>
        /// <param name="document">The document to render.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="document"/> parameter is <c>null</c>.</exception>
        public void Render(Document document)
        {
            // The document is paginated once here, before any renderer is prepared, because the
            // multicast preparation path never paginates on its own.
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }
            
            // Ensure the document has been paginated
            document.Repaginate();
            
            // Initialize each renderer    
            this._renderers.Each(renderer => renderer.PrepareMulticastRender(document));
            
            // Signal the renderers to emit document output to their targets
            foreach (var page in document.Pages)
            {
                // Every renderer receives each event before the next event starts, so all outputs
                // advance through the document in step.
                this._renderers.Each(renderer => renderer.PreRender(page));

                foreach (var topic in page.Topics)
                {
                    // The callbacks run once per topic for all renderers together, not once per
                    // renderer.
                    this._preRenderTopic(topic);

                    // Only page-level topics are passed; their non-topic content is walked inside
                    // each renderer, and nested topics arrive as page topics of their own.
                    this._renderers.Each(renderer => renderer.RenderMulticastTopic(topic));

                    this._postRenderTopic(topic);
                }

                // If any renderer throws, the remaining renderers are not completed and their
                // state is left open until they are disposed.
                this._renderers.Each(renderer => renderer.PostRender(page));
            }

            // Signal rendering engines about the end of rendering operations
            this._preFinalization.Raise();
            
            // Signal rendering engines to clean up
            this._renderers.Each(renderer => renderer.CompleteMulticastRender());
        }
    }
}
