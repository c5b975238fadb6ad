/*
 * Lists the classic processing modes. Each carries a short Description that
 * EnumToDescriptionConverter shows in place of the member name, for example "Index" for
 * ProcessIndexes.
 */
using System.ComponentModel;

namespace GarbeNix.LegiTest.Ssas.Enums
{
    public enum ClassicProcessMode
    {
        [Description("Clear")]
        ProcessClear,

        [Description("Data")]
        ProcessData,

        [Description("Default")]
        ProcessDefault,

        [Description("Defrag")]
        ProcessDefrag,

        [Description("Full")]
        ProcessFull,

        [Description("Index")]
        ProcessIndexes,

        [Description("Update")]
        ProcessUpdate,
    }
}
