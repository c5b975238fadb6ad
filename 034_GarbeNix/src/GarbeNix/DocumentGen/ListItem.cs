/*
 * A list entry node that may hold topic links, paragraphs or nested lists. It can start empty,
 * with one bare paragraph of text, or with one given object.
 */
using System;
using System.Collections.Generic;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    public class ListItem : DocumentObject
    {
        /// <summary>
        /// Static and read-only, so one set is shared by every ListItem. Including List lets lists
        /// nest inside items.
        /// </summary>
        static readonly ObjectTypeSet ValidChildTypes = new ObjectTypeSet()
            {
                DocumentObjectType.TopicLink,
                DocumentObjectType.Paragraph,
                DocumentObjectType.List
            };

        public ListItem()
        {
        }

        public ListItem(string text)
        {
            // The paragraph is marked bare, the same form TableDataCell uses in its text
            // constructor.
            this.Add(new Paragraph(text, true));
        }

        public ListItem(DocumentObject @object)
        {
            this.Add(@object);
        }

        public override DocumentObjectType ObjectType
        {
            get 
            { 
                return DocumentObjectType.ListItem;
            }
        }

        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            // Null throws, and an Image or CodeSegment child is refused because neither kind is in
            // the set.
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
