' Answers questions about the running environment through Windows calls and runtime facts.
' GetPlatform reads the machine's processor architecture from native system info, and GetOsBitness
' folds that into 32 or 64 bits. GetAppBitness judges the current process by pointer size, so a
' 32-bit process on a 64-bit OS gives Bit32 from GetAppBitness but Bit64 from GetOsBitness.
' LaunchEmail hands a mailto URI to the default handler. RetrieveGuid turns a COM ProgID into its
' class ID text.
Imports System.Runtime.InteropServices


Public Module SystemHelper

#Region "Bitness Determination"

    <DllImport("kernel32.dll")>
    Private Sub GetNativeSystemInfo(ByRef info As SystemInfo)
    End Sub

    ''' <summary>
    ''' Field order and widths mirror the native SYSTEM_INFO layout, because the structure is
    ''' marshaled sequentially by reference; the IntPtr fields take 4 or 8 bytes with the process,
    ''' which keeps the later offsets aligned either way.
    ''' </summary>
    Public Structure SystemInfo
        Public wProcessorArchitecture As Short
        Public wReserved As Short
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As IntPtr
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public wProcessorLevel As Short
        Public wProcessorRevision As Short
    End Structure

    ' A select list of known Windows processor architectures
    Public Enum Platform
        ' Intel 32-bit 
        X86 = 0
        ' Intel 64-bit
        Ia64 = 6
        ' AMD 64-bit
        X64 = 9
        Unknown = UInt16.MaxValue
    End Enum

    ' This enumeration is intended just to help keep code more readable.
    Public Enum Bitness
        Bit32 = 1
        Bit64 = 2
        Unknown = 0
    End Enum

    Private Const [ia64] As UInt16 = CInt(Platform.Ia64)  '6;
    Private Const [x64] As UInt16 = CInt(Platform.X64)  '9;
    Private Const [x86] As UInt16 = CInt(Platform.X86)  '0;


    ' Used for weak managed differentiation between 32-bit or 64-bit "process" architecture
    Public Function GetPlatform() As Platform
        Dim _processorArchitecture As New SystemInfo
        GetNativeSystemInfo(_processorArchitecture)

        ' Any architecture code other than the three constants falls through to Unknown.
        Select Case _processorArchitecture.wProcessorArchitecture
            Case [x86]
                Return SystemHelper.Platform.X86
            Case [ia64]
                Return SystemHelper.Platform.Ia64
            Case [x64]
                Return SystemHelper.Platform.X64
            Case Else
                Return ZENMEFEN.TaskFactory.SystemHelper.Platform.Unknown
        End Select
    End Function 'GetPlatform

    Public Function GetAppBitness() As Bitness
        ' IntPtr.Size is the pointer width of the running process: 8 bytes gives Bit64 and 4 gives
        ' Bit32.
        If IntPtr.Size = 8 Then
            Return Bitness.Bit64
        ElseIf IntPtr.Size = 4 Then
            Return Bitness.Bit32
        Else
            Return Bitness.Unknown
        End If
    End Function 'GetAppBitness

    Public Function GetOsBitness() As Bitness
        ' strong differentiation between 32-bit or 64-bit OS architecture
        Select Case GetPlatform()
            ' Unknown reaches Case Else, so an unrecognized architecture is reported as 32-bit
            ' rather than Unknown.
            Case Platform.Ia64, Platform.X64
                Return bitness.Bit64
            Case Else
                Return Bitness.Bit32
        End Select
    End Function 'GetOsBitness

#End Region 'Bitness Determination

#Region "Launch Email"
    Public Sub LaunchEmail(ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String)
        Try
            Dim p As Process
            ' Nothing for the subject or body becomes an empty string before escaping, and a space
            ' turns into %20; any exception from starting the handler is discarded, so callers get
            ' no failure signal.
            p = Process.Start("mailto:" + strTo + "?subject=" + Uri.EscapeDataString(If(strSubject, String.Empty)) + "&body=" + Uri.EscapeDataString(If(strBody, String.Empty)) + "")
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Retrieve Class Guid"

    Private Declare Ansi Function CLSIDFromProgID Lib "ole32.dll" (<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszProgID As String,
     ByRef pCLSID As Guid) As Integer


    Public Function RetrieveGuid(ByVal programId As String) As String
        Dim result As Integer
        ' Create an instance of the structure
        Dim clsid As Guid = Guid.Empty
        ' The call returns an HRESULT, and 0 (S_OK) means clsid was filled in.
        result = CLSIDFromProgID(programId, clsid)
        Dim objResult As String

        If result = 0 Then
            ' Default Guid formatting gives 32 lowercase hex digits in hyphenated groups; any
            ' nonzero HRESULT yields Nothing instead.
            objResult = clsid.ToString()
        Else
            objResult = Nothing
        End If

        Return objResult
    End Function 'RetrieveGuid

#End Region


End Module 'SystemHelper
