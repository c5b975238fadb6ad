/*
 * A text node carrying a string plus bare-segment and bold flags, which may contain topic links,
 * code segments and further paragraphs. Every constructor funnels into the two-argument one.
 */
using System;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    public class Paragraph : DocumentObject
    {
        string _text;
        /// <summary>
        /// Shared by all instances. Unlike ListItem's set, it admits CodeSegment but not List or
        /// Image.
        /// </summary>
        static readonly ObjectTypeSet ValidChildTypes = new ObjectTypeSet()
            {
                DocumentObjectType.TopicLink,
                DocumentObjectType.Paragraph,
                DocumentObjectType.CodeSegment
            };

        /// <summary>
        /// Empty text, not bare.
        /// </summary>
        public Paragraph() : this(string.Empty, false)
        {
        }

        public Paragraph(string text) : this(text, false)
        {
        }

        public Paragraph(string text, bool isBareSegment)
        {
            // Text is stored as given, and null is not rejected.
            this.Text = text;
            this.IsBareSegment = isBareSegment;
        }

        /// <summary>
        /// Set to true by the text constructors of ListItem and TableDataCell, which wrap their
        /// string in a paragraph of this kind.
        /// </summary>
        public bool IsBareSegment
        {
            get;
            set;
        }

        /// <summary>
        /// No constructor sets it, so it starts false.
        /// </summary>
        public bool IsBold
        {
            get;
            set;
        }

        public override DocumentObjectType ObjectType
        {
            get 
            { 
                return DocumentObjectType.Paragraph;
            }
        }

        public string Text
        {
            get 
            { 
                return _text;
            }
            set 
            { 
                _text = value;
            }
        }

        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            // Throws on null before the set lookup.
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
