/*
 * A double-precision setting with optional bounds from NumericOption; Accept and AddToGroup send
 * it to the visitor's double overload and the group's DoubleOptions list.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class DoubleOption : NumericOption<double>
    {
        /// <summary>
        /// Chains to the bounded base constructor with both bounds null.
        /// </summary>
        public DoubleOption([Localizable(false)] string elementName, string title,
            string description, double defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// A null minValue or maxValue leaves that side without a bound, e.g. null and 1.0 sets
        /// only an upper limit of 1.0.
        /// </summary>
        public DoubleOption([Localizable(false)] string elementName, string title,
            string description, double defaultValue,
            double? minValue, double? maxValue) :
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

            group.DoubleOptions.Add(this);
        }
    }
}
