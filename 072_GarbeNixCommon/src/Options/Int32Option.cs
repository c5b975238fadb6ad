/*
 * Int32 option built on NumericOption, which supplies value storage, XML conversion and optional
 * bounds. This class contributes visitor dispatch and placement in the group's Int32 collection.
 */
namespace GarbeNix.Common.Options
{
    using System;

    using System.ComponentModel;

    public class Int32Option : NumericOption<Int32>
    {
        public Int32Option([Localizable(false)] string elementName, string title, string description, Int32 defaultValue)
            : base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Both bounds are nullable and are handed to NumericOption unchanged; null means no value
        /// is stored for that side.
        /// </summary>
        public Int32Option([Localizable(false)] string elementName, string title, string description, Int32 defaultValue, Int32? minValue, Int32? maxValue)
            : base(elementName, title, description, defaultValue, minValue, maxValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            // Passing this with static type Int32Option selects the matching Visit overload at
            // compile time.
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // Adds the option only to the group's Int32 list, keeping options separated by value
            // type.
            group.Int32Options.Add(this);
        }
    }
}
