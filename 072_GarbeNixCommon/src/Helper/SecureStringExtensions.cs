using System;
using System.Runtime.InteropServices;
using System.Security;

namespace GarbeNix.Common.Helper
{
    public static class SecureStringExtensions
    {
        /// <summary>Returns the plain text of the secure string; null gives null.</summary>
        public static string ConvertToInsecureString(this SecureString value)
        {
            if (value == null)
            {
                return null;
            }

            var pointer = IntPtr.Zero;
            try
            {
                pointer = Marshal.SecureStringToGlobalAllocUnicode(value);
                return Marshal.PtrToStringUni(pointer);
            }
            finally
            {
                Marshal.ZeroFreeGlobalAllocUnicode(pointer);
            }
        }
    }
}
