/*
 * Lets callers read or switch Excel's multithreaded calculation through one bool property, called
 * by DispId 600 over IDispatch.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("000244B1-0000-0000-C000-000000000046"), TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface MultiThreadedCalculation
    {
        [DispId(600)]
        bool Enabled { get; [param: In] set; }

    }
}
