/*
 * Declares Excel's workbook collection with only its Open method and enumeration. No InterfaceType
 * attribute is given, so the runtime treats the interface as dual.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("000208DB-0000-0000-C000-000000000046"), TypeIdentifier, DefaultMember("_Default")]
    public interface Workbooks : IEnumerable
    {
        /// <summary>
        /// Fifteen managed parameters are declared. Every argument after Filename is optional and
        /// crosses as a VARIANT, so callers may leave it out. LCIDConversion(15) makes the runtime
        /// insert the current culture's locale ID as the sixteenth unmanaged argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x783), LCIDConversion(15)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Microsoft.Office.Interop.Excel.Workbook Open([In, MarshalAs(UnmanagedType.BStr)] string Filename, [In, Optional, MarshalAs(UnmanagedType.Struct)] object UpdateLinks, [In, Optional, MarshalAs(UnmanagedType.Struct)] object ReadOnly, [Optional, In, MarshalAs(UnmanagedType.Struct)] object Format, [In, MarshalAs(UnmanagedType.Struct), Optional] object Password, [MarshalAs(UnmanagedType.Struct), Optional, In] object WriteResPassword, [MarshalAs(UnmanagedType.Struct), In, Optional] object IgnoreReadOnlyRecommended, [Optional, MarshalAs(UnmanagedType.Struct), In] object Origin, [In, MarshalAs(UnmanagedType.Struct), Optional] object Delimiter, [Optional, MarshalAs(UnmanagedType.Struct), In] object Editable, [Optional, In, MarshalAs(UnmanagedType.Struct)] object Notify, [Optional, MarshalAs(UnmanagedType.Struct), In] object Converter, [Optional, In, MarshalAs(UnmanagedType.Struct)] object AddToMru, [Optional, In, MarshalAs(UnmanagedType.Struct)] object Local, [Optional, In, MarshalAs(UnmanagedType.Struct)] object CorruptLoad);
    }
}
