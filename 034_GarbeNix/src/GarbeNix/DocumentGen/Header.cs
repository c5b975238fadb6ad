using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// A heading inside a topic, one level below the topic's own heading.
    /// </summary>
    public class Header : DocumentObject
    {
        public Header(string text)
        {
            this.Text = text;
        }

        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.Header; }
        }

        public string Text { get; set; }

        /// <summary>
        /// A header is a leaf.
        /// </summary>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            return false;
        }

        internal override void PostRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PostRender(this);
        }

        internal override void PreRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
