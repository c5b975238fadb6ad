/*
 * Which side of a compared pair a filter tests: the left object, the right object, or either one.
 */
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    public enum FilterMatchSource
    {
        [Description("Left object")]
        LeftObject,
        [Description("Right object")]
        RightObject,
        [Description("Left or right object")]
        LeftOrRightObject
    }
}
