/*
 * Whether filter results are inherited: not at all, from the parent object only, or from any
 * referenced object.
 */
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    public enum FilterInheritance
    {
        [Description("None")]
        None,
        [Description("From parent object only")]
        FromParentObjectOnly,
        [Description("From any referenced object")]
        FromAnyReferencedObject
    }
}
