/*
 * Excel's link-update choices as the integers 1 to 3, matched to Excel by the type identifier.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("00020813-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Excel.XlUpdateLinks")]
    public enum XlUpdateLinks
    {
        xlUpdateLinksUserSetting = 1,
        xlUpdateLinksNever = 2,
        xlUpdateLinksAlways = 3
    }
}
