/*
 * Describes one Excel workbook connection over IDispatch: its name, its default value, its
 * connection type, and the typed OLE DB or ODBC sub-object. A caller reads Type first to decide
 * which of the two sub-object properties applies to the connection.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("00024485-0000-0000-C000-000000000046"), DefaultMember("_Default"), TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface WorkbookConnection
    {
        [DispId(110)]
        string Name { [DispId(110), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.BStr)] get; [DispId(110), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0)]
        string _Default { [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Comes back as an XlConnectionType number. For example, 1 pairs with the OLEDBConnection
        /// property and 2 with ODBCConnection.
        /// </summary>
        [DispId(0x6c)]
        Microsoft.Office.Interop.Excel.XlConnectionType Type { [DispId(0x6c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Returned as an interface pointer wrapped in the OLEDBConnection interface. It is
        /// read-only, with only a getter declared.
        /// </summary>
        [DispId(0xa89)]
        Microsoft.Office.Interop.Excel.OLEDBConnection OLEDBConnection { [DispId(0xa89), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0xa8a)]
        Microsoft.Office.Interop.Excel.ODBCConnection ODBCConnection { [DispId(0xa8a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)] get; }

    }
}
