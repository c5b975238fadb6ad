' Reports the machine's processor architecture and OS bitness by calling GetNativeSystemInfo
' through NativeMethods into a SYSTEM_INFO structure. GetPlatform maps the architecture code to
' enumPlatform, and GetOSBitness builds on GetPlatform, so each call queries the system again.
Imports System.Runtime.InteropServices

Friend Module SystemHelper

    Private Const PROCESSOR_ARCHITECTURE_INTEL As UShort = 0 ' x86 Intel
    Private Const PROCESSOR_ARCHITECTURE_IA64 As UShort = 6  ' Itanium
    Private Const PROCESSOR_ARCHITECTURE_AMD64 As UShort = 9 ' x64 AMD
    Private Const PROCESSOR_ARCHITECTURE_UNKNOWN As UShort = &HFFFFUS

    ''' <summary>
    ''' Gets the platform.
    ''' </summary>
    ''' <returns>The platform.</returns>
    Public Function GetPlatform() As enumPlatform
        Dim systemInfo As New SYSTEM_INFO()
        ' GetNativeSystemInfo reports the real hardware architecture, even for a 32-bit process
        ' running under WOW64 on 64-bit Windows.
        NativeMethods.GetNativeSystemInfo(systemInfo)
        Select Case systemInfo.wProcessorArchitecture
            Case PROCESSOR_ARCHITECTURE_IA64
                Return enumPlatform.IA64
            Case PROCESSOR_ARCHITECTURE_INTEL
                Return enumPlatform.X86
            Case PROCESSOR_ARCHITECTURE_AMD64
                Return enumPlatform.X64
            Case Else
                Return enumPlatform.Unknown
        End Select
    End Function
    ''' <summary>
    ''' enum for platform
    ''' </summary>
    Public Enum enumPlatform
        ''' <summary>
        ''' Members reuse the native codes, so the enum and a raw wProcessorArchitecture value line
        ''' up; codes that are not listed become Unknown in GetPlatform.
        ''' </summary>
        X86 = PROCESSOR_ARCHITECTURE_INTEL  ' x86 Intel
        IA64 = PROCESSOR_ARCHITECTURE_IA64  ' Itanium
        X64 = PROCESSOR_ARCHITECTURE_AMD64  ' x64 AMD
        Unknown = PROCESSOR_ARCHITECTURE_UNKNOWN
    End Enum

    Public Function GetOSBitness() As enumBitness
        Dim platform As enumPlatform = GetPlatform()
        ' Example: an x64 machine reports 9, GetPlatform gives X64, and the result is Bit64; X86
        ' and Unknown both give Bit32, so enumBitness.Unknown is never returned.
        If platform = enumPlatform.IA64 Or platform = enumPlatform.X64 Then
            Return enumBitness.Bit64
        Else
            Return enumBitness.Bit32
        End If
    End Function
    ''' <summary>
    ''' enum for hardware bitness
    ''' </summary>
    Public Enum enumBitness
        Bit32 = 1
        Bit64 = 2
        Unknown = 0
    End Enum

    ''' <summary>
    ''' Sequential layout keeps field order matching the native structure; the pointer-sized fields
    ''' use IntPtr and UIntPtr, so sizes stay correct in both 32- and 64-bit processes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
   Public Structure SYSTEM_INFO
        Public wProcessorArchitecture As UShort
        ''' <summary>
        ''' wProcessorArchitecture and wReserved together fill the leading 32-bit union of the
        ''' native structure.
        ''' </summary>
        Public wReserved As UShort
        Public dwPageSize As UInteger
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As UIntPtr
        Public dwNumberOfProcessors As UInteger
        Public dwProcessorType As UInteger
        Public dwAllocationGranularity As UInteger
        Public wProcessorLevel As UShort
        Public wProcessorRevision As UShort
    End Structure

End Module
