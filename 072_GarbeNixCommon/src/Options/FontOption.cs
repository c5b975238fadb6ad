/*
 * Stores a System.Drawing.Font option as one XML element with family, size-in-points and style
 * attributes, and reads it back the same way. FromXElement builds a Font only when all three
 * attributes read successfully. A missing or unparsable attribute, or a Font constructor failure
 * caught in ValueResult, records a load warning and falls back to DefaultValue.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;

    public class FontOption : Option<Font>
    {
        public FontOption([Localizable(false)] string elementName, string title, string description, Font defaultValue)
            : base(elementName, title, description, defaultValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            visitor.Visit(this);
        }
      
        /// <summary>
        /// Size is written as SizeInPoints, and ValueResult rebuilds the font with the Font(string,
        /// float, FontStyle) constructor, whose unit is points, so a round trip keeps the same
        /// size.
        /// </summary>
        public override XElement ToXElement()
        {
            return new XElement(
                ElementName, 
                Value.FontFamily.Name.ToXAttribute("family"), 
                Value.SizeInPoints.ToXAttribute("size"), 
                Value.Style.ToXAttribute("style"));
        }

        public override void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The attribute callbacks fill these placeholders; they are used only after all three
            // reads have succeeded.
            string fontName = null;
            var fontSize = 0.0F;
            var fontStyle = FontStyle.Regular;

            // The reads are nested, so a failure at family means size and style are never read.
            if (element.StoreChildAttribute("family", n => fontName = n))
            {
                if (element.ParseChildAttribute("size", XAttributeParsers.Single(n => fontSize = n)))
                {
                    if (element.ParseChildAttribute("style", XAttributeParsers.Enumeration<FontStyle>(n => fontStyle = n)))
                    {
                        Value = ValueResult(element, fontName, fontSize, fontStyle);
                        return;
                    }
                }
            }

            // Reached when any attribute is missing or fails to parse; the whole element text is
            // kept as the attempted value.
            SetLoadWarning(new LoadWarning(ElementName, typeof(Font), element.ToString(), DefaultValue.ToString()));
            Value = DefaultValue;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Default value to be applied on any error condition.")]
        private Font ValueResult(XElement element, string fontName, float fontSize, FontStyle fontStyle)
        {
            // The Font constructor throws on a size of zero or less, among other cases, so a
            // parsed size of 0 still ends in the default font and a warning.
            try
            {
                return new Font(fontName, fontSize, fontStyle);
            }
            catch
            {
                SetLoadWarning(new LoadWarning(ElementName, typeof(Font), element.ToString(), DefaultValue.ToString()));
                return DefaultValue;
            }
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.FontOptions.Add(this);
        }
    }
}
