/*
 * A decimal setting built on NumericOption, which keeps optional lower and upper bounds; the
 * visitor and group hooks route it to decimal-specific handling.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class DecimalOption : NumericOption<decimal>
    {
        /// <summary>
        /// No bounds, so MinValue and MaxValue both stay null.
        /// </summary>
        public DecimalOption([Localizable(false)] string elementName, string title,
            string description, decimal defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Either bound may be null to leave that side open; passing 0 and null sets only a lower
        /// bound.
        /// </summary>
        public DecimalOption([Localizable(false)] string elementName, string title,
            string description, decimal defaultValue,
            decimal? minValue, decimal? maxValue) :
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

            group.DecimalOptions.Add(this);
        }
    }
}
