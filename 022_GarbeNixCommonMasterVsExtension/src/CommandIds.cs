/*
 * Integer command IDs that, paired with the command-set GUID in Guids, identify menu items;
 * GarbeNixDotComCommand registers CmdGarbeNixDotCom.
 */
namespace GarbeNix.Common.MasterVsExtension
{
    internal static class CommandIds
    {
        public const int GarbeNixMainMenu = 0x1000;
        public const int GarbeNixMainMenuGroup = 0x1001;

        /// <summary>
        /// Each submenu takes a block starting at 0x1N00, and its menu group takes the next value.
        /// </summary>
        public const int GarbeNixProductsGroup = 0x1002;
        public const int BIxPressSubMenu = 0x1100;
        public const int BIxPressMenuGroup = 0x1101;

        public const int CodeSliceSubMenu = 0x1200;
        public const int CodeSliceMenuGroup = 0x1201;

        public const int DocxPressSubMenu = 0x1300;
        public const int DocxPressMenuGroup = 0x1301;

        public const int LegiTestSubMenu = 0x1400;
        public const int LegiTestMenuGroup = 0x1401;

        public const int CmdGarbeNixDotCom = 0x1900;
    }
}
