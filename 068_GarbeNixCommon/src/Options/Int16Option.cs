using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Int16 option with optional minimum and maximum held by the numeric base.
    /// </summary>
    public class Int16Option : NumericOption<Int16>
    {
        public Int16Option([Localizable(false)] string elementName, string title,
            string description, Int16 defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Either bound may be null to leave that side open.
        /// </summary>
        public Int16Option([Localizable(false)] string elementName, string title,
            string description, Int16 defaultValue,
            Int16? minValue, Int16? maxValue) :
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

            group.Int16Options.Add(this);
        }
    }
}
