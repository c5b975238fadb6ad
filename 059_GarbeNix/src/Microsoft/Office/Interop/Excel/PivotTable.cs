/*
 * Exposes a few members of an Excel pivot table through IDispatch: its default value, its name,
 * and a table refresh. Each member is marked as runtime-implemented, so calls go to the COM object
 * by DispId with no managed body.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("00020872-0000-0000-C000-000000000046"), DefaultMember("_Default"), TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface PivotTable
    {
        /// <summary>
        /// DispId 0 is the COM default value, and DefaultMember names it for late-bound calls.
        /// Strings cross as BSTR in both directions.
        /// </summary>
        [DispId(0)]
        string _Default { [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6e)]
        string Name { [DispId(0x6e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x6e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Returns the bool that Excel reports for the refresh.
        /// </summary>
        [DispId(0x2cd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RefreshTable();
    }
}
