/*
 * A Font option with its own XML form: instead of one text value it writes family name, size in
 * points and style as separate entries, and on load rebuilds the font. Whenever a part is missing,
 * fails to parse or is rejected by the Font constructor, it records a LoadWarning and uses the
 * default.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Options
{
    public class FontOption : Option<Font>
    {
        /// <summary>
        /// These names are used both to read and to write, so renaming one makes previously saved
        /// fonts load as the default.
        /// </summary>
        private const string FONT_FAMILY = "FontFamily";
        private const string FONT_SIZE = "FontSize";
        private const string FONT_STYLE = "FontStyle";

        public FontOption([Localizable(false)] string elementName, string title, string description, Font defaultValue) :
            base(elementName, title, description, defaultValue)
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

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.FontOptions.Add(this);
        }

        public override void FromXElement(XElement element)
        {
            if ( element == null )
            {
                throw new ArgumentNullException( "element" );
            }

            string fontName = null;
            var size = 0f;
            var style = FontStyle.Regular;

            // Each step runs only if the one before succeeded, so the first failure skips the
            // remaining reads and goes straight to the warning branch.
            var storedNameSuccess = element.StoreChildAttribute( FONT_FAMILY, c => fontName = c );
            var sizeSuccess = storedNameSuccess && element.ParseChildAttribute( FONT_SIZE, XAttributeParsers.Single( 
                c => size = c ) );
            var styleSuccess = sizeSuccess && element.ParseChildAttribute( FONT_STYLE, XAttributeParsers.Enumeration<FontStyle>(
                c => style = c ) );

            if ( storedNameSuccess && sizeSuccess && styleSuccess )
            {
                // Even when all three parse, the Font constructor can still reject the
                // combination, for example a size of 0, which CreateFont turns into the default.
                Value = CreateFont( element, fontName, size, style );
            }
            else
            {
                SetLoadWarning( new LoadWarning(ElementName, typeof(Font), element.ToString(), DefaultValue.ToString() ) );
                Value = DefaultValue;
            }
        }

        public override XElement ToXElement()
        {
            // The Font(string, float, FontStyle) constructor used on load measures size in points,
            // so writing SizeInPoints lets the size round-trip.
            return new XElement( ElementName,
                Value.FontFamily.Name.ToXAttribute( FONT_FAMILY ),
                Value.SizeInPoints.ToXAttribute( FONT_SIZE ),
                Value.Style.ToXAttribute( FONT_STYLE ) );
        }

        private Font CreateFont( XElement element, string fontName, float size, FontStyle style )
        {
            try
            {
                return new Font(fontName, size, style);
            }
            catch
            {
                SetLoadWarning( new LoadWarning( ElementName, typeof( Font ), element.ToString(), DefaultValue.ToString() ) );
                return DefaultValue;
            }
        }
    }
}
