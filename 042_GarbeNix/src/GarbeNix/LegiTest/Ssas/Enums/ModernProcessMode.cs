/*
 * Lists the modern processing modes. Their Descriptions reuse the classic labels, so ClearValues
 * shows as "Clear" and Automatic as "Default".
 */
using System.ComponentModel;

namespace GarbeNix.LegiTest.Ssas.Enums
{
    public enum ModernProcessMode
    {
        [Description("Clear")]
        ClearValues,

        [Description("Data")]
        DataOnly,

        [Description("Default")]
        Automatic,

        [Description("Defrag")]
        Defragment,

        [Description("Full")]
        Full,
    }
}
