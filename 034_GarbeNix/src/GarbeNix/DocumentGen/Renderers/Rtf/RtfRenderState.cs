namespace GarbeNix.DocumentGen.Renderers.Rtf
{
    using System;
    using System.IO;
    using GarbeNix.Common.Helper;
    using GarbeNix.DocumentGen.Enumerations;

    /// <summary>
    /// Represents the state of a renderer that writes a document as RTF.
    /// </summary>
    public class RtfRenderState : RenderState
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfRenderState"/> class.
        /// </summary>
        /// <param name="document">The document object.</param>
        public RtfRenderState(Document document)
            : base(document)
        {
            // A new state starts with no active list style.
            this.CurrentListStyle = ListStyle.None;
        }

        /// <summary>
        /// Gets the current RTF document output stream.
        /// </summary>
        /// <value>The current RTF document output stream.</value>
        public TextWriter CurrentDocumentWriter { get; private set; }

        /// <summary>
        /// Set and read by the renderer while it writes lists; this class holds the value but never
        /// updates it.
        /// </summary>
        public int CurrentListItem
        {
            get; 
            set;
        }

        public int CurrentListLevel
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the current list style associated with a given list level.
        /// </summary>
        /// <value>The list style.</value>
        public ListStyle CurrentListStyle { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the first page has been emitted.  This is necessary to limit the usage of
        /// page-breaking operations on top of new-document operations.
        /// </summary>
        /// <value><c>true</c> if the first page has been emitted; otherwise, <c>false</c>.</value>
        public bool FirstPageEmitted { get; set; }

        /// <summary>
        /// Closes the current stream writer and disposes resources.
        /// </summary>
        public void CloseDocumentWriter()
        {
            // Dispose of current stream writer
            if (this.CurrentDocumentWriter != null)
            {
                // Closing also disposes the underlying file stream; Dispose afterwards does
                // nothing more but is kept for symmetry.
                this.CurrentDocumentWriter.Close();
                this.CurrentDocumentWriter.Dispose();
                // Cleared so that a later OpenDocumentWriter creates a new writer and a repeated
                // close does nothing.
                this.CurrentDocumentWriter = null;
            }
        }

        /// <summary>
        /// Opens a new document writer.
        /// </summary>
        /// <param name="options">The options.</param>
        public void OpenDocumentWriter(RtfRenderOptions options)
        {
            // Null options are rejected before any file is touched.
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            // Ensure a document writer exists
            if (this.CurrentDocumentWriter == null)
            {
                // The target directory is created first, because StreamWriter throws when the
                // directory does not exist.
                FileHelper.EnsureDirectoryExistsForFile(options.FileName);

                // Create the file and attach a text writer
                this.CurrentDocumentWriter = new StreamWriter(options.FileName);
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // The base implementation is empty; the writer is closed only on the disposing path,
            // since the finalizer must not touch the managed writer.
            base.Dispose(disposing);

            if (disposing)
            {
                // Close the document writer
                this.CloseDocumentWriter();
            }
        }
    }
}
