/*
 * Int64 option whose storage, XML conversion and optional bounds all come from NumericOption. It
 * adds just visitor dispatch and registration in the group's Int64 collection.
 */
namespace GarbeNix.Common.Options
{
    using System;

    using System.ComponentModel;

    public class Int64Option : NumericOption<Int64>
    {
        public Int64Option([Localizable(false)] string elementName, string title, string description, Int64 defaultValue)
            : base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// The nullable bounds are forwarded to NumericOption as given; null leaves MinValue or
        /// MaxValue empty.
        /// </summary>
        public Int64Option([Localizable(false)] string elementName, string title, string description, Int64 defaultValue, Int64? minValue, Int64? maxValue)
            : base(elementName, title, description, defaultValue, minValue, maxValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            // Because this is typed Int64Option here, the compiler picks the Visit overload for
            // that type.
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // The option lands only in the group's Int64-specific collection.
            group.Int64Options.Add(this);
        }
    }
}
