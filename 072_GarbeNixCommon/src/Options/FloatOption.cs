/*
 * Float-valued option that inherits value storage, XML reading and writing, and optional bounds
 * from NumericOption. It adds only two things: dispatch to a visitor and registration in a group's
 * float collection.
 */
namespace GarbeNix.Common.Options
{
    using System;

    using System.ComponentModel;

    public class FloatOption : NumericOption<float>
    {
        public FloatOption([Localizable(false)] string elementName, string title, string description, float defaultValue)
            : base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// The nullable bounds go straight to NumericOption, which stores them as MinValue and
        /// MaxValue; null leaves that property null.
        /// </summary>
        public FloatOption([Localizable(false)] string elementName, string title, string description, float defaultValue, float? minValue, float? maxValue)
            : base(elementName, title, description, defaultValue, minValue, maxValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            // The argument's static type is FloatOption, so the compiler binds the Visit overload
            // that accepts FloatOption.
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // The option goes only into the group's float-specific collection.
            group.FloatOptions.Add(this);
        }
    }
}
