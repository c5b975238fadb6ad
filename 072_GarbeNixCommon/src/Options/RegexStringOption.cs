/*
 * A string option that also carries a regular expression pattern. The pattern is stored as given
 * and not checked here, and the option joins its group's StringOptions, the same collection that
 * plain string options use.
 */
using System;

namespace GarbeNix.Common.Options
{
    public class RegexStringOption : Option<string>
    {
        public RegexStringOption(string elementName, string title, string description, string defaultValue, string pattern)
            : base(elementName, title, description, defaultValue)
        {
            Pattern = pattern;
        }

        public string Pattern { get; private set; }

        public override void Accept(IOptionVisitor visitor)
        {
            if(visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }
            // The static type of this selects the visitor overload for this class.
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
