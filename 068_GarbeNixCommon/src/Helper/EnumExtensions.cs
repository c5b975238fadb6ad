/*
 * Reads display metadata that attributes place on enum members: descriptions, nouns, plurals, a
 * selectable flag and an ordering key. Each method finds the member's field by the name ToString
 * returns and reads its custom attributes, falling back to a default when the attribute is absent.
 * That lookup works only for a value that is a single declared member; for a combined or
 * undeclared value GetField finds no field.
 */
namespace GarbeNix.Common.Helper
{
    using System;
    using System.ComponentModel;
    using System.Reflection;
    using GarbeNix.Common.Attributes;

    public static class EnumExtensions
    {
        public static string GetDescription(this Enum value)
        {
            // An Enum parameter is a boxed reference, so null can reach here.
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            string output = value.ToString();
            FieldInfo fi = value.GetType().GetField(output);

            // Grab the human readable name attribute
            object[] attributes = fi.GetCustomAttributes(typeof(NounAttribute), false);
            // A NounAttribute takes precedence over a DescriptionAttribute; the member name is
            // returned only when neither is present.
            if (attributes.Length > 0)
            {
                NounAttribute attribute = attributes[0] as NounAttribute;
                if (attribute != null)
                {
                    return attribute.Description;
                }
            }

            // retrieve the description attribute
            attributes = fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length > 0)
            {
                DescriptionAttribute attribute = attributes[0] as DescriptionAttribute;
                if (attribute != null)
                {
                    return attribute.Description;
                }
            }

            return output;
        }

        public static bool GetSelectable(this Enum value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            string enumString = value.ToString();
            FieldInfo fi = value.GetType().GetField(enumString);

            // Grab the selectable attribute
            object[] attributes = fi.GetCustomAttributes(typeof(SelectableAttribute), false);
            if (attributes.Length > 0)
            {
                SelectableAttribute attribute = attributes[0] as SelectableAttribute;
                // A present attribute decides by its Value; a member without one counts as
                // selectable.
                return attribute != null && attribute.Value;
            }

            return true;
        }

        public static string GetNoun(this Enum value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            string output = value.ToString();
            FieldInfo fi = value.GetType().GetField(output);

            // Grab the human readable name attribute
            object[] attributes = fi.GetCustomAttributes(typeof(NounAttribute), false);
            if (attributes.Length > 0)
            {
                NounAttribute attribute = attributes[0] as NounAttribute;
                if (attribute != null)
                {
                    // Unlike GetDescription, this method does not consult a DescriptionAttribute.
                    output = attribute.Description;
                }
            }

            return output;
        }

        public static string GetPlural(this Enum value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            string output = value.ToString();
            FieldInfo fi = value.GetType().GetField(output);

            // Grab the plural name attribute
            object[] attributes = fi.GetCustomAttributes(typeof(PluralAttribute), false);
            if (attributes.Length > 0)
            {
                PluralAttribute attribute = attributes[0] as PluralAttribute;
                if (attribute != null)
                {
                    // The plural text is read from the attribute's Description property. Without
                    // the attribute, the bare member name is returned, not a pluralised form.
                    output = attribute.Description;
                }
            }

            return output;
        }

        /// <summary>
        ///   Returns an integer representation of the value of the object.  Will check for the presence of a sorting attribute.  If found, will return an integer which represents the ordering of the enumerated value.
        /// </summary>
        /// <param name="value"> The value. </param>
        /// <returns> </returns>
        public static int GetOrderingKey(this Enum value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // GetField is used on the result directly, so the same single-member requirement holds
            // here.
            var attributes = value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(OrderingKeyAttribute), false);
            if (attributes.Length > 0)
            {
                var attribute = attributes[0] as OrderingKeyAttribute;
                if (attribute != null)
                {
                    return attribute.Number;
                }
            }

            // Members without the attribute all get 0. They tie with any member whose Number is 0
            // and sort before members with positive numbers.
            return 0;
        }
    }
}
