/*
 * Gives access to an Excel ODBC connection's background-query flag and its refresh.
 * BackgroundQuery uses DispId 0x593, the same id OLEDBConnection uses for it.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("0002448E-0000-0000-C000-000000000046"), TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ODBCConnection
    {
        [DispId(0x593)]
        bool BackgroundQuery { get; [param: In] set; }

        /// <summary>
        /// Refreshes this connection.
        /// </summary>
        void Refresh();

    }
}
