/*
 * Tags a member with a legacy level-2 type name, kept as the base Description. GetLegacyLevel2Type
 * reads it from DatabaseObjectSubClass fields.
 */
using System;

namespace Garvibex.SchemaEngine.Attributes
{

    [AttributeUsage(AttributeTargets.All)]
    public sealed class LegacyLevel2TypeAttribute : System.ComponentModel.DescriptionAttribute
    {
        //
        // Constructors
        //
        public LegacyLevel2TypeAttribute([System.ComponentModel.Localizable(false)] string typeName)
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
                // The type name is returned unchanged from the constructor argument.
                return base.Description;
            }
        }
    }
}
