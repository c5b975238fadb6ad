/*
 * A plain string option with a flag for whether empty or null values are allowed. It registers in
 * its group's StringOptions and passes itself to the visitor overload for its own class.
 */
using System;

namespace GarbeNix.Common.Options
{
    public class StringOption : Option<string>
    {
        /// <summary>
        /// Sets emptyOrNullAllowed to false; this class only stores the flag and does not check it.
        /// </summary>
        public StringOption(string elementName, string title, string description, string defaultValue)
            : this(elementName, title, description, defaultValue, false)
        {
        }
        public StringOption(string elementName, string title, string description, string defaultValue, bool emptyOrNullAllowed)
            : base(elementName, title, description, defaultValue)
        {
            EmptyOrNullAllowed = emptyOrNullAllowed;
        }

        public bool EmptyOrNullAllowed { get; private set; }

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
            group.StringOptions.Add(this);
        }
    }
}
