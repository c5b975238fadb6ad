namespace App
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The COM call that turns a pipeline component's class id into its ProgID.
    /// </summary>
    internal static class ShellNativeMethods
    {
        /// <summary>
        /// Returns an HRESULT (0 on success); the ProgID is only set on success.
        /// </summary>
        [DllImport("ole32.dll")]
        public static extern int ProgIDFromCLSID([In] ref Guid clsid, [MarshalAs(UnmanagedType.LPWStr)] out string lplpszProgId);
    }
}
