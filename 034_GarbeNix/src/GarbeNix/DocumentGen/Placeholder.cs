using System;
using System.Collections.Generic;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// A named block of content that renderers may mark (HTML writes a div with its id, class and
    /// attributes).
    /// </summary>
    public class Placeholder : DocumentObject
    {
        private static readonly ObjectTypeSet ValidChildTypes = new ObjectTypeSet
            {
                DocumentObjectType.CodeSegment,
                DocumentObjectType.Header,
                DocumentObjectType.Image,
                DocumentObjectType.List,
                DocumentObjectType.Paragraph,
                DocumentObjectType.Table,
                DocumentObjectType.TopicLink,
                DocumentObjectType.Placeholder
            };

        public Placeholder(string id, string className)
        {
            this.Id = id;
            this.Class = className;
            this.Attributes = new Dictionary<string, string>();
        }

        public IDictionary<string, string> Attributes { get; private set; }

        public string Class { get; set; }

        public string Id { get; set; }

        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.Placeholder; }
        }

        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
                throw new ArgumentNullException("document");

            return ValidChildTypes.Contains(document.ObjectType);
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
