using System;
using System.Globalization;

namespace GarbeNix.DocumentGen.Renderers.Html {
    /// <summary>
    ///     Provides a cache container for working data used by the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderer" />.
    /// </summary>
    public class ChmRenderState : HtmlRenderState {
        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderState" /> class for a given <see cref="GarbeNix.DocumentGen.Document" />.
        /// </summary>
        /// <param name="document">
        ///     A <see cref="GarbeNix.DocumentGen.Document" /> object instance containing the document that the renderer will generate output from.
        /// </param>
        public ChmRenderState(Document document)
            : base(document, false) {}

        /// <summary>
        ///     Returns the physical file name for a given <see cref="GarbeNix.DocumentGen.DocumentPage" /> object, without the directory and path portion.
        /// </summary>
        /// <param name="documentPageObject">
        ///     A <see cref="GarbeNix.DocumentGen.DocumentPage" /> object to be rendered.
        /// </param>
        /// <returns>
        ///     "default" for the default page, otherwise the page number formatted with six digits.
        /// </returns>
        protected override String GetDocumentPageFileName(DocumentPage documentPageObject) {
            if (documentPageObject == null) {
                throw new ArgumentNullException("documentPageObject");
            }

            // Compiled help pages are named by page number as six zero-padded digits. For example,
            // page 42 becomes "000042", which keeps names unique and free of title characters;
            // only the "_default" page keeps the name "default". The invariant culture keeps the
            // digits ASCII whatever the current culture is.
            return documentPageObject.FileTitle == "_default"
                       ? "default"
                       : documentPageObject.PageNumber.ToString("000000", CultureInfo.InvariantCulture);
        }

        /// <summary>
        ///     Gets a <see cref="String" /> containing the HTML path reference to prefix before referencing an HTML file name.  All compiled help pages share one directory, so the prefix is empty.
        /// </summary>
        /// <param name="documentPageObject">
        ///     A <see cref="GarbeNix.DocumentGen.DocumentPage" /> object to be rendered.
        /// </param>
        /// <returns>
        ///     An empty string.
        /// </returns>
        protected override String GetRelativePath(DocumentPage documentPageObject) {
            // All pages sit in one flat folder, so links between pages need no directory prefix.
            return String.Empty;
        }
    }
}
