/*
 * A Color setting whose stored text is the HTML color form, converted in both directions with
 * System.Drawing's ColorTranslator.
 */
using System;
using System.ComponentModel;
using System.Drawing;

namespace GarbeNix.Common.Options
{
    public class ColorOption : Option<Color>
    {
        public ColorOption([Localizable(false)] string elementName, string title,
            string description, Color defaultValue) :
            base(elementName, title, description, defaultValue)
        {
            // Both delegates are set together so saving and loading use the same format; for
            // example, an unnamed color with RGB 18, 52, 86 is written as "#123456" and read back
            // to those components.
            Serialize = ColorTranslator.ToHtml;
            Deserialize = ColorTranslator.FromHtml;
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

            group.ColorOptions.Add(this);
        }
    }
}
