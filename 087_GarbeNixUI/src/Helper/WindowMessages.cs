/*
 * Gives readable names to Win32 window message codes: erase background, mouse activate, the two
 * scroll messages, and each mouse button, wheel and hover message. The enum is internal, and its
 * uint base matches the message id type.
 */
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.UI.Helper
{
    [SuppressMessage("StyleCop.CSharp.DocumentationRules", "*", Justification = "Weird naming for API compatibility")]
    internal enum WindowMessages : uint
    {
        EraseBackground = 0x0014,
        MouseActivate = 0x0021,
        HorizontalScroll = 0x0114,
        VerticalScroll = 0x0115,
        MouseMove = 0x0200,
        LeftButtonDown = 0x0201,
        LeftButtonUp = 0x0202,
        LeftButtonDoubleClick = 0x0203,
        RightButtonDown = 0x0204,
        RightButtonUp = 0x0205,
        RightButtonDoubleClick = 0x0206,
        MiddleButtonDown = 0x0207,
        MiddleButtonUp = 0x0208,
        MiddleButtonDoubleClick = 0x0209,
        MouseWheel = 0x020A,
        XButtonDown = 0x020B,
        XButtonUp = 0x020C,
        XButtonDoubleClick = 0x020D,
        MouseHorizontalWheel = 0x020E,
        MouseHover = 0x02A1
    }
}
