namespace GarbeNix.DocumentGen.Renderers
{
    using System;

    /// <summary>
    /// Represents the state of a renderer.
    /// </summary>
    public abstract class RenderState : IDisposable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RenderState"/> class.
        /// </summary>
        /// <param name="document">The document object describing the document and associated metadata.</param>
        protected RenderState(Document document)
        {
            // Null is accepted here; the state only keeps the reference for the renderer to
            // consult.
            this.Document = document;
        }

        /// <summary>
        /// Gets the document to use when the rendering engine needs reflective knowledge about document objects.
        /// </summary>
        /// <value>The document.</value>
        public Document Document { get; private set; }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            // The public Dispose is not virtual; subclasses release resources by overriding
            // Dispose(bool) instead.
            this.Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Finalizes an instance of the RenderState class.
        /// </summary>
        ~RenderState()
        {
            // The finalizer passes false, so overrides must release only unmanaged resources on
            // this path.
            this.Dispose(false);
        }
    }
}
