/*
 * An option whose allowed values come from a function called each time a value is loaded, not a
 * fixed list. One key selector, ToString by default, both writes the value and finds it again on
 * load by case-insensitive match; unmatched text records an InvalidValueLoadWarning and falls back
 * to the default.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarbeNix.Common.Options
{
    public class DynamicListOption<T> : Option<T>
    {
        private Func<IEnumerable<T>> values;

        /// <summary>
        /// Uses ToString as the key, which gives the same matching as DropDownListOption over a
        /// live source.
        /// </summary>
        public DynamicListOption([Localizable(false)] string elementName, string title,
            string description, T defaultValue, Func<IEnumerable<T>> values) :
            this(elementName, title, description, defaultValue, values, c => c.ToString())
        {
        }

        public DynamicListOption([Localizable(false)] string elementName, string title,
            string description, T defaultValue, Func<IEnumerable<T>> values, Func<T, string> keySelector) : 
            base(elementName, title, description, defaultValue)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            if (keySelector == null)
            {
                throw new ArgumentNullException("keySelector");
            }

            this.values = values;

            // Writing with the same keySelector used for matching keeps save and load consistent;
            // values with equal keys collapse to the first one the source yields.
            Serialize = keySelector;
            Deserialize = x =>
            {
                // The source runs here, at load time, so a key saved earlier but no longer
                // produced by the source loads as the default with a warning.
                var optionValues = new List<T>(Values());
                if (optionValues.Any(c => string.Equals(keySelector(c), x, StringComparison.OrdinalIgnoreCase)))
                {
                    return optionValues.First(c => string.Equals(keySelector(c), x, StringComparison.OrdinalIgnoreCase));
                }
                else
                {
                    SetLoadWarning(new InvalidValueLoadWarning(elementName, x, defaultValue.ToString()));
                    return defaultValue;
                }
            };

        }

        public Func<IEnumerable<T>> Values
        {
            get { return values; }
            private set { values = value; }
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if ( visitor == null )
            {
                throw new ArgumentNullException( "visitor" );
            }

            visitor.Visit( this );
        }

        public override void AddToGroup( IOptionGroup group )
        {
            if ( group == null )
            {
                throw new ArgumentNullException( "group" );
            }

            group.DynamicListOptions<T>().Add( this );
        }
    }
}
