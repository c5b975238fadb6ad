/*
 * Base for numeric options, adding optional lower and upper bounds to Option<T>; restricting T to
 * comparable value types lets the bounds be nullable and compared.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public abstract class NumericOption<T> : Option<T> where T : struct, IComparable<T>
    {
        protected NumericOption([Localizable(false)] string elementName, string title, 
            string description, T defaultValue) : 
            this(elementName, title, description, defaultValue, null, null)
        {
        }

        protected NumericOption([Localizable(false)] string elementName,
            string title, string description, T defaultValue, 
            T? minValue, T? maxValue) :
            base(elementName, title, description, defaultValue)
        {
            // Stored as given; null records that no bound was set on that side.
            MinValue = minValue;
            MaxValue = maxValue;
        }

        public T? MaxValue { get; private set; }

        public T? MinValue { get; private set; }
    }
}
