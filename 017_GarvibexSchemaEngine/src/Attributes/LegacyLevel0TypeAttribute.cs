/*
 * Tags a member with a legacy level-0 type name, kept as the Description of the base
 * DescriptionAttribute. GetLegacyLevel0Type reads it from DatabaseObjectSubClass fields.
 */
using System;

namespace Garvibex.SchemaEngine.Attributes
{

    [AttributeUsage(AttributeTargets.All)]
    public sealed class LegacyLevel0TypeAttribute : System.ComponentModel.DescriptionAttribute
    {
        //
        // Constructors
        //
        public LegacyLevel0TypeAttribute([System.ComponentModel.Localizable(false)] string typeName)
            : base(typeName)
        {
        }

        //
        // Properties
        //
        public string TypeName
        {
            get
            {
                // TypeName and Description always hold the same string.
                return base.Description;
            }
        }
    }
}
