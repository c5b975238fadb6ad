using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a header cell in a table.
    /// </summary>
    public class TableHeaderCell : TableCell
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderCell"/> class.
        /// </summary>
        /// <param name="text">
        /// The text.
        /// </param>
        public TableHeaderCell(string text)
        {
            // The text is wrapped in a paragraph; the second argument marks it differently from
            // the plain text a data cell gets.
            this.Add(new Paragraph(text, true));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderCell"/> class.
        /// </summary>
        /// <param name="object">
        /// The document object.
        /// </param>
        public TableHeaderCell(DocumentObject @object)
        {
            // The object is added as the cell's only child, with no wrapping.
            this.Add(@object);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderCell"/> class.
        /// </summary>
        public TableHeaderCell()
        {
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.TableHeaderCell; }
        }

        /// <summary>
        /// The renderer closes the header cell after its content has been rendered.
        /// </summary>
        internal override void PostRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PostRender(this);
        }

        internal override void PreRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
