using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Int32 option with optional minimum and maximum held by the numeric base.
    /// </summary>
    public class Int32Option : NumericOption<Int32>
    {
        public Int32Option([Localizable(false)] string elementName, string title,
            string description, Int32 defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Either bound may be null to leave that side open.
        /// </summary>
        public Int32Option([Localizable(false)] string elementName, string title,
            string description, Int32 defaultValue,
            Int32? minValue, Int32? maxValue) :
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

            group.Int32Options.Add(this);
        }
    }
}
