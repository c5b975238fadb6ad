/*
 * Extension methods turn an enum value into the string that a description-based attribute stores
 * on its field. Each method takes the value's name from ToString, finds the public field of that
 * name by reflection, and asks for attributes of one exact type without inheritance. It then
 * returns the first attribute's Description. A field without that attribute gives an empty string,
 * so callers cannot tell a missing attribute from one that holds an empty string.
 */
using System.Reflection;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Attributes
{
    public static class SchemaEngineEnumHelper
    {

        public static string GetPermissionPrefix(this DatabaseObjectClass value)
        {
            // ToString gives the member name, e.g. "Schema" for 3. An undefined number gives its
            // digits instead, GetField then returns null, and the next call throws
            // NullReferenceException.
            string result = value.ToString();

            object[] attributes = (typeof(DatabaseObjectClass).GetField(result).GetCustomAttributes( typeof(PermissionPrefixAttribute), false) );

            // For example, Schema carries one PermissionPrefix of "SCHEMA", which becomes the
            // result.
            if (attributes.Length > 0)
            {
                PermissionPrefixAttribute attribute = attributes[0] as PermissionPrefixAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        public static string GetLevel0Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();

            // Only Level0TypeAttribute is read; the legacy variant is a separate type, read by
            // GetLegacyLevel0Type.
            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(Level0TypeAttribute), false));

            if (attributes.Length > 0)
            {
                Level0TypeAttribute attribute = attributes[0] as Level0TypeAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                // A subclass member with no level-0 attribute returns empty rather than throwing.
                result = string.Empty;
            }

            return result;
        }

        public static string GetLevel1Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();

            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(Level1TypeAttribute), false));

            if (attributes.Length > 0)
            {
                Level1TypeAttribute attribute = attributes[0] as Level1TypeAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        public static string GetLevel2Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();

            // The pattern repeats with Level2TypeAttribute, so a member tagged only at levels 0
            // and 1 returns empty here.
            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(Level2TypeAttribute), false));

            if (attributes.Length > 0)
            {
                Level2TypeAttribute attribute = attributes[0] as Level2TypeAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        public static string GetLegacyLevel0Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();

            // Legacy and current level names are separate attributes, so one member can carry
            // different strings for each.
            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(LegacyLevel0TypeAttribute), false));

            if (attributes.Length > 0)
            {
                LegacyLevel0TypeAttribute attribute = attributes[0] as LegacyLevel0TypeAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        public static string GetLegacyLevel1Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();
            
            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(LegacyLevel1TypeAttribute), false));

            if (attributes.Length > 0)
            {
                LegacyLevel1TypeAttribute attribute = attributes[0] as LegacyLevel1TypeAttribute;
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                // Empty here means the member has no legacy level-1 name.
                result = string.Empty;
            }

            return result;
        }

        public static string GetLegacyLevel2Type(this DatabaseObjectSubClass value)
        {
            string result = value.ToString();

            object[] attributes = (typeof(DatabaseObjectSubClass).GetField(result).GetCustomAttributes(typeof(LegacyLevel2TypeAttribute), false));

            if (attributes.Length > 0)
            {
                LegacyLevel2TypeAttribute attribute = attributes[0] as LegacyLevel2TypeAttribute;
                // The as-cast yields the attribute because GetCustomAttributes filtered on this
                // sealed type.
                result = (attribute != null ? attribute.Description : string.Empty);
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }
    }
}
