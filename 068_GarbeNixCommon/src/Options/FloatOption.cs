/*
 * A single-precision setting with optional bounds inherited from NumericOption; it registers in
 * the group's FloatOptions list and dispatches to the visitor's float overload.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class FloatOption : NumericOption<float>
    {
        /// <summary>
        /// Both bounds stay null, so no limit is recorded.
        /// </summary>
        public FloatOption([Localizable(false)] string elementName, string title,
            string description, float defaultValue) :
            base(elementName, title, description, defaultValue)
        {
        }

        /// <summary>
        /// Each bound is independent; passing 0.5 and null records a minimum of 0.5 and no maximum.
        /// </summary>
        public FloatOption([Localizable(false)] string elementName, string title,
            string description, float defaultValue,
            float? minValue, float? maxValue) :
            base(elementName, title, description, defaultValue, minValue, maxValue)
        {
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if ( visitor == null )
            {
                throw new ArgumentNullException( "visitor" );
            }

            visitor.Visit( this );
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if ( group == null )
            {
                throw new ArgumentNullException( "group" );
            }

            group.FloatOptions.Add( this );
        }
    }
}
