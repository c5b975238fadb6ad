/*
 * Declares two Win32 imports: GetWindowThreadProcessId from user32 reports the process id that
 * owns a window handle, and CoRegisterMessageFilter from Ole32 installs a COM message filter.
 */
using System;
using System.Runtime.InteropServices;
using GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh;

namespace GarbeNix.TaskFactory.Tasks
{
    internal class NativeMethods
    {
        private NativeMethods()
        {
        }

        [DllImport("user32.dll")]
        public static extern uint GetWindowThreadProcessId(IntPtr hWnd, out int lpdwProcessId);

        [DllImport("Ole32.dll")]
        public static extern int CoRegisterMessageFilter(IOleMessageFilter newFilter, out IOleMessageFilter oldFilter);
    }
}
