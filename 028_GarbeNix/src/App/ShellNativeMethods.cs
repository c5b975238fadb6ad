namespace App
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The COM call that turns a pipeline component's class id into its ProgID, and the shell calls that
    /// take an icon out of a native file and free it.
    /// </summary>
    internal static class ShellNativeMethods
    {
        /// <summary>
        /// Returns an HRESULT (0 on success); the ProgID is only set on success.
        /// </summary>
        [DllImport("ole32.dll")]
        public static extern int ProgIDFromCLSID([In] ref Guid clsid, [MarshalAs(UnmanagedType.LPWStr)] out string lplpszProgId);

        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        public static extern int ExtractIconEx(string lpszFile, int nIconIndex, IntPtr[] phiconLarge, IntPtr[] phiconSmall, int nIcons);

        [DllImport("user32.dll")]
        public static extern bool DestroyIcon(IntPtr hIcon);
    }
}
