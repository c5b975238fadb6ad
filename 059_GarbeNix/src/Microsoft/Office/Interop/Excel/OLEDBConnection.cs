/*
 * Gives access to an Excel OLE DB connection: refresh it, toggle background querying, and read
 * whether it is OLAP. Calls go through IDispatch by DispId, and the runtime-implemented members
 * have no managed body.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("0002448D-0000-0000-C000-000000000046"), TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface OLEDBConnection
    {
        [DispId(0x589), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Refresh();

        [DispId(0x593)]
        bool BackgroundQuery { get; [param: In] set; }

        /// <summary>
        /// Only a getter is declared, so OLAP can be read but not set from this code.
        /// </summary>
        [DispId(0x81d)]
        bool OLAP { [DispId(0x81d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

    }
}
