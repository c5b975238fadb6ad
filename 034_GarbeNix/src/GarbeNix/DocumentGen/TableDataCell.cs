/*
 * A concrete table cell that can start empty, with one child object, or with a string wrapped as a
 * bare paragraph. It forwards itself to the renderer before and after its turn.
 */
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    public class TableDataCell : TableCell
    {
        public TableDataCell(string text)
        {
            // Same wrapping as ListItem's text constructor: one bare Paragraph holds the text.
            this.Add(new Paragraph(text, true));
        }

        public TableDataCell(DocumentObject @object)
        {
            this.Add(@object);
        }

        public TableDataCell()
        {
        }

        public override DocumentObjectType ObjectType
        {
            get 
            { 
                return DocumentObjectType.TableDataCell;
            }
        }

        internal override void PostRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PostRender(this);
        }

        /// <summary>
        /// The overload is chosen by the static type TableDataCell, and state is unused.
        /// </summary>
        internal override void PreRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
