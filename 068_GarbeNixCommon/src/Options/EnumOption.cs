/*
 * An option over an enum type whose stored text is read with Enum.Parse, ignoring case.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class EnumOption<T> : Option<T> where T : struct
    {
        public EnumOption([Localizable(false)] string elementName, string title,
            string description, T defaultValue) :
            base(elementName, title, description, defaultValue)
        {
            // The struct constraint cannot express "enum", so this runtime check rejects types
            // such as int when the option is built.
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("T must be an Enum Type");
            }

            // Matching ignores case, so "red" loads a member named Red; text naming no member
            // makes Enum.Parse throw instead of falling back to the default.
            Deserialize = c => (T)Enum.Parse(typeof(T), c, true);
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

            group.EnumOptions<T>().Add(this);
        }
    }
}
