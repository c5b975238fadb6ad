/*
 * Stores a permission prefix as a Description; GetPermissionPrefix reads it from
 * DatabaseObjectClass fields.
 */
namespace Garvibex.SchemaEngine.Attributes
{
    public sealed class PermissionPrefixAttribute : System.ComponentModel.DescriptionAttribute
    {
        public PermissionPrefixAttribute(string prefix)
            : base(prefix)
        {
        }
    }
}
