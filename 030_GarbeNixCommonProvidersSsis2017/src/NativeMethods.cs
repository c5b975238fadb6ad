/*
 * Win32 P/Invoke declarations: ole32 ProgIDFromCLSID maps a COM class id to its ProgID string and
 * returns an HRESULT, shell32 ExtractIconEx fills handle arrays with icons taken from a file, and
 * user32 DestroyIcon releases such icon handles.
 */
namespace GarbeNix.Common.Providers.Ssis2017
{
  using System;
  using System.Runtime.InteropServices;
  using System.ComponentModel;
  using System.Diagnostics.CodeAnalysis;

  static class NativeMethods
  {
    [DllImport("ole32.dll")]
    [Localizable(false)]
    public static extern int ProgIDFromCLSID([In] ref Guid clsid, [MarshalAs(UnmanagedType.LPWStr)] out string lplpszProgId);

    [DllImport("shell32.dll", CharSet = CharSet.Auto)]
    [Localizable(false)]
    public static extern uint ExtractIconEx(string szFileName, int nIconIndex, IntPtr[] phiconLarge, IntPtr[] phiconSmall, uint nIcons);

    [DllImport("user32")]
    [Localizable(false)]
    public static extern bool DestroyIcon(IntPtr hIcon);
  }
}
