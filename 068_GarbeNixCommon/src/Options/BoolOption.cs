/*
 * A boolean setting that plugs into the option visitor and group machinery; it adds no conversion
 * of its own, so saving and loading rely on what Option<bool> provides.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class BoolOption : Option<bool>
    {
        public BoolOption([Localizable(false)] string elementName, string title, string description, bool defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            // Passing this with its static type BoolOption selects the visitor's bool-specific
            // Visit overload.
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.BoolOptions.Add(this);
        }
    }
}
