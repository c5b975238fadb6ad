/*
 * An option limited to a fixed set of values captured at construction. Values are written with
 * ToString and read back by finding the first listed value whose ToString matches the stored text,
 * ignoring case; text matching none records an InvalidValueLoadWarning and yields the default.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Represents a DropDownList option. DropDownListOption is able to define pre-set values to an option.
    /// </summary>
    /// <typeparam name="T">The type for the DropDownListOption.</typeparam>
    public class DropDownListOption<T> : Option<T>
    {
        private readonly List<T> values;

        /// <summary>
        /// Initializes a new instance of the <see cref="DropDownListOption{T}"/> class.
        /// </summary>
        public DropDownListOption([Localizable(false)] string elementName, string title, 
            string description, T defaultValue, IEnumerable<T> values)
            : base(elementName, title, description, defaultValue)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // Copied so later changes to the caller's sequence do not alter the allowed set.
            this.values = new List<T>(values);

            Serialize = new Func<T, string>(x => x.ToString());
            Deserialize = x =>
            {
                // With values Low and High, stored "high" loads as High, while "Mid" records a
                // warning holding the element name, "Mid" and the default's text, then returns the
                // default.
                var optionValues = new List<T>(this.values);
                if (optionValues.Any(c => string.Equals(c.ToString(), x, StringComparison.OrdinalIgnoreCase)))
                {
                    // First is reached only after Any found a match, so it cannot throw here; if
                    // two values share the same text, the earlier one wins.
                    return optionValues.First(c => string.Equals(c.ToString(), x, StringComparison.OrdinalIgnoreCase));
                }
                else
                {
                    SetLoadWarning(new InvalidValueLoadWarning(elementName, x, defaultValue.ToString()));
                    return defaultValue;
                }
            };
        }

        public IEnumerable<T> Values
        {
            get { return values; }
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

            group.DropDownListOptions<T>().Add(this);
        }
    }
}
