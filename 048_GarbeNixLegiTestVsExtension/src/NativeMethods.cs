/*
 * Gathers user32 interop: mouse-button window-message constants and a SendMessage overload
 * returning its last argument as a COM object; instances are prevented.
 */
using System;
using System.Runtime.InteropServices;

namespace GarbeNix.LegiTest.VsExtension
{
	class NativeMethods
	{
		private NativeMethods() { }

		public const int WM_LBUTTONDOWN = 0x201;
        public const int WM_LBUTTONDBLCLK = 0x203;
        public const int WM_RBUTTONDOWN = 0x204;
		public const int WM_MBUTTONDOWN = 0x207;

		[DllImport("user32.dll")]
		public static extern IntPtr SendMessage(IntPtr hwnd, int Msg, IntPtr wParam, [MarshalAs(UnmanagedType.IUnknown)] out object lParam);
	} // class
} // namespace
