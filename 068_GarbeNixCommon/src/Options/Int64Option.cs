using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Int64 option with optional minimum and maximum held by the numeric base.
    /// </summary>
    public class Int64Option : NumericOption<Int64>
    {
        public Int64Option([Localizable(false)] string elementName, string title,
            string description, Int64 defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Either bound may be null to leave that side open.
        /// </summary>
        public Int64Option([Localizable(false)] string elementName, string title,
            string description, Int64 defaultValue,
            Int64? minValue, Int64? maxValue) :
            base(elementName, title, description, defaultValue, minValue, maxValue)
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

            group.Int64Options.Add(this);
        }
    }
}
