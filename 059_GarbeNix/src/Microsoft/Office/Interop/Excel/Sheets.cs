/*
 * Declares only enumeration over Excel's sheets, through the COM new-enum member DispId -4 and a
 * marshaler that adapts IEnumVARIANT to IEnumerator. With no InterfaceType attribute, the runtime
 * treats this interface as dual rather than dispatch-only.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("000208D7-0000-0000-C000-000000000046"), TypeIdentifier, DefaultMember("_Default")]
    public interface Sheets : IEnumerable
    {
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalCookie="8D560B9D-D32F-4c11-8F36-6608F57E5F23", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }
}
