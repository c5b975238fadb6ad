using System;

using GarbeNix.Common.Helper;

namespace GarbeNix.DocumentGen.Renderers.Html {
    /// <summary>
    ///     Provides a cache container for working data used by the <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlFramesetRenderer" />.
    /// </summary>
    public class HtmlFramesetRenderState : HtmlRenderState {
        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlFramesetRenderState" /> class for a given <see cref="GarbeNix.DocumentGen.Document" />.
        /// </summary>
        /// <param name="document">
        ///     A <see cref="GarbeNix.DocumentGen.Document" /> object instance containing the document that the renderer will generate output from.
        /// </param>
        public HtmlFramesetRenderState(Document document)
            : base(document, false) {}

        /// <summary>
        ///     Returns the physical file name for a given <see cref="GarbeNix.DocumentGen.DocumentPage" /> object, without the directory and path portion.
        /// </summary>
        /// <param name="documentPageObject">
        ///     A <see cref="GarbeNix.DocumentGen.DocumentPage" /> object to be rendered.
        /// </param>
        /// <returns>
        ///     A file name (without directory and path portion) into which the current document page should be rendered, based on the page's file title.
        /// </returns>
        protected override String GetDocumentPageFileName(DocumentPage documentPageObject) {
            // The page's FileTitle must not be null; it is used directly below.
            if (documentPageObject == null) {
                throw new ArgumentNullException("documentPageObject");
            }

            String fileName = documentPageObject.FileTitle;

            // The document's "_default" page becomes "default", which produces "default.html", the
            // file the frameset's content frame loads first.
            if (fileName == "_default") {
                fileName = "default";
            }

            // GetSafeFileName is called with '_', so the resulting name never comes from the title
            // unchanged; that character is passed as the replacement.
            return fileName.GetSafeFileName('_');
        }
    }
}
