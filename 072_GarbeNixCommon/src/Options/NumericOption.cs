/*
 * Base for numeric options that adds optional lower and upper bounds as nullable values of the
 * same struct type. Here the bounds are only stored; reading, writing and Value come from Option.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.ComponentModel;

    public abstract class NumericOption<T> : Option<T>
        where T : struct, IComparable<T>
    {
        protected NumericOption([Localizable(false)] string elementName, string title, string description, T defaultValue)
            : this(elementName, title, description, defaultValue, null, null)
        {
        }

        protected NumericOption([Localizable(false)] string elementName, string title, string description, T defaultValue, T? minValue, T? maxValue)
            : base(elementName, title, description, defaultValue)
        {
            MinValue = minValue;
            MaxValue = maxValue;
        }

        public T? MinValue { get; private set; }

        public T? MaxValue { get; private set; }
    }
}
