/*
 * Two selector modes, each with display text supplied through DescriptionAttribute.
 */
using System.ComponentModel;
namespace GarbeNix.CarbonFramework.UI.Enums
{
    public enum ObjectSelectorMode : int
    {
        [Description("Object Name")]
        ObjectName = 0,

        [Description("Object Type")]
        ObjectType
    }
}
