/*
 * Int16 option that leaves value storage, XML handling and optional bounds to NumericOption. It
 * adds only visitor dispatch and registration in a group's Int16 collection.
 */
namespace GarbeNix.Common.Options
{
    using System;

    using System.ComponentModel;

    public class Int16Option : NumericOption<Int16>
    {
        public Int16Option([Localizable(false)] string elementName, string title, string description, Int16 defaultValue)
            : base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// minValue and maxValue pass unchanged to NumericOption; a null argument leaves MinValue
        /// or MaxValue null.
        /// </summary>
        public Int16Option([Localizable(false)] string elementName, string title, string description, Int16 defaultValue, Int16? minValue, Int16? maxValue)
            : base(elementName, title, description, defaultValue, minValue, maxValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            // The static type of this is Int16Option, so the Visit overload accepting Int16Option
            // is the one bound.
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // Registers the option only in the group's Int16-specific collection.
            group.Int16Options.Add(this);
        }
    }
}
