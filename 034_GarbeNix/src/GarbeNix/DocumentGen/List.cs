/*
 * A list node that accepts only list items as children. It defaults to an unordered style and can
 * be built from plain strings or from ready items.
 */
using System;
using System.Collections.Generic;
using GarbeNix.DocumentGen.Enumerations;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    public class List : DocumentObject
    {
        public List()
        {
            this.Style = ListStyle.Unordered;
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so Style is Unordered before items are
        /// added. Each string becomes a ListItem holding one bare Paragraph; for example, {"a","b"}
        /// gives two items.
        /// </summary>
        public List(IEnumerable<string> strings) : this()
        {
            if (strings == null)
            {
                throw new ArgumentNullException("strings");
            }

            foreach (string str in strings)
            {
                this.Add(new ListItem(str));
            }
        }

        public List(IEnumerable<ListItem> listItemObjects) : this()
        {
            // Null is rejected before iterating, and an empty sequence gives an empty list.
            if (listItemObjects == null)
            {
                throw new ArgumentNullException("listItemObjects");
            }

            foreach (ListItem li in listItemObjects)
            {
                this.Add(li);
            }
        }

        /// <summary>
        /// Only stored here; nothing in this class reads it.
        /// </summary>
        public bool IsCollapsibleRoot
        {
            get;
            set;
        }

        public override DocumentObjectType ObjectType
        {
            get 
            { 
                return DocumentObjectType.List;
            }
        }

        public ListStyle Style
        {
            get;
            set;
        }

        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            // Throws on null, then accepts only the ListItem kind, so a Paragraph has to be
            // wrapped in a ListItem first.
            return (document.ObjectType == DocumentObjectType.ListItem);
        }

        internal override void PostRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PostRender(this);
        }

        /// <summary>
        /// The renderer overload is picked by the static type List, and state is ignored.
        /// </summary>
        internal override void PreRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
