/*
 * Declares a COM interop interface for a project reference that extends Reference2, giving each
 * member a fixed dispatch id for late-bound calls. The Guid with [TypeIdentifier] lets the runtime
 * treat this declaration as equivalent to other declarations of the same COM interface.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using VSLangProj;
using VSLangProj2;

namespace VSLangProj80
{
    /// <summary>
    /// Manually added interface for the Reference3 interface that isn't
    /// defined in the VSLangProj assembly.
    /// </summary>
    [ComImport]
    [Guid("5021602E-2025-4299-88D2-0A92E8B41ADF")]
    [TypeIdentifier]
    public interface Reference3 : Reference2
    {
        /// <summary>
        /// InternalCall gives no managed body; the call is forwarded to the underlying COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void Remove();

        /// <summary>
        /// String getters marshal the returned BSTR into a managed string.
        /// </summary>
        [DispId(5)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(5)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(8)]
        string Path { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(8)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// CopyLocal and SpecificVersion have setters; [param: In] marshals the new value only into
        /// the COM call.
        /// </summary>
        [DispId(17)]
        bool CopyLocal { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(17)] get;
                         [MethodImpl(MethodImplOptions.InternalCall)] [DispId(17)]
                         [param: In]
                         set; }

        [DispId(22)]
        string Version { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(22)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(120)]
        bool SpecificVersion { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(120)] get;
        [MethodImpl(MethodImplOptions.InternalCall)] [DispId(120)] [param: In]
        set; }

        [DispId(125)]
        bool AutoReferenced { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(125)] get; }
    } // Reference3
} // VSLangProj80
